Namespace MinoLix.Web.Views
    ' The user whose password is reset is the view's LoginName.
    Public Interface IResetPasswordView
        Inherits IMembershipView
        Shadows Property PasswordResetQuestion() As String
        Property ResetPasswordResult() As String
        ReadOnly Property Ticket() As String
    End Interface
End Namespace
