Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.Views

Namespace MinoLix.Web.Presenters
    Public Class MembershipPresenter
        Private ReadOnly view As IMembershipView

        Public Sub New(ByVal view As IMembershipView)
            Me.view = view
        End Sub

        ''' <summary>
        ''' Sets userLogin.LoginStatus and hands the object to the view's LoginResult. An unknown
        ''' name ends in InvalidCredentials, because user is Nothing.
        ''' </summary>
        Public Sub ExecuteUserLogin(ByVal userLogin As UserLogin)
            Dim user As MembershipUser = Membership.GetUser(userLogin.LoginName, False)
            ' The page tells a locked-out user to wait 10 minutes: an older lockout is lifted.
            If user IsNot Nothing AndAlso user.IsLockedOut AndAlso user.LastLockoutDate.AddMinutes(Membership.PasswordAttemptWindow) < DateTime.Now Then user.UnlockUser()

            If Membership.ValidateUser(userLogin.LoginName, userLogin.Password) Then
                ' The cookie is not persistent. It carries the stored user name from the earlier
                ' lookup, not the typed LoginName.
                FormsAuthentication.SetAuthCookie(user.UserName, False)
                userLogin.LoginStatus = UserLogin.Status.Good
            ElseIf user IsNot Nothing AndAlso Membership.GetUser(user.UserName, False).IsLockedOut Then
                userLogin.LoginStatus = UserLogin.Status.MaximumInvalidPasswordAttemptExceeded
            Else
                userLogin.LoginStatus = UserLogin.Status.InvalidCredentials
            End If
            view.LoginResult = userLogin
        End Sub
    End Class
End Namespace
