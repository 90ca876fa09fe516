' Stand-in for AjaxControlToolkit, which no package registry here serves: the watermark becomes the box's placeholder.
Namespace AjaxControlToolkit
    Public Class TextBoxWatermarkExtender
        Inherits System.Web.UI.Control

        Public Property TargetControlID As String
        Public Property WatermarkText As String

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            CType(NamingContainer.FindControl(TargetControlID), System.Web.UI.WebControls.WebControl).Attributes("placeholder") = WatermarkText
        End Sub
    End Class
End Namespace
