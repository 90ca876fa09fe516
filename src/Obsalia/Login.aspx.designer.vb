Option Strict On
Option Explicit On


Partial Public Class Login

    Protected WithEvents btnGo As Global.System.Web.UI.WebControls.Button

    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image

    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image

    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents TextBoxWatermarkExtender1 As Global.AjaxControlToolkit.TextBoxWatermarkExtender

    Protected WithEvents txtPassword As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents TextBoxWatermarkExtender2 As Global.AjaxControlToolkit.TextBoxWatermarkExtender

    Protected WithEvents lbtnForgotPassword As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents lblLoginError As Global.System.Web.UI.WebControls.Label

    Protected WithEvents btnLogin As Global.System.Web.UI.WebControls.Button

    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents msgBox As Global.GenericPopup

End Class
