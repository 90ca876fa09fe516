Imports MinoLix.Web.Views

Namespace MinoLix.Web.Presenters
    Public Class ResetPasswordPresenter
        Private ReadOnly view As IResetPasswordView

        Public Sub New(ByVal view As IResetPasswordView)
            Me.view = view
        End Sub

        ' Mails the user a reset link holding a ticket that names the user and expires in an hour.
        Public Sub SendPasswordResetTicket()
            Dim user As MembershipUser = Membership.GetUser(view.LoginName, False)
            Dim ticket As String = FormsAuthentication.Encrypt(New FormsAuthenticationTicket(user.UserName, False, 60))
            Dim link As New Uri(HttpContext.Current.Request.Url, "ResetPassword.aspx?ticket=" + HttpUtility.UrlEncode(ticket))
            Diagnostics.SendMail(user.Email, "Password reset", "To choose a new password, open " + link.AbsoluteUri)
        End Sub
    End Class
End Namespace
