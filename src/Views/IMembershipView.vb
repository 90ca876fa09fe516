Imports MinoLix.Web.BusinessObjects

Namespace MinoLix.Web.Views
    ''' <summary>
    ''' Presenters write results through the write-only properties and read the form's input through
    ''' the read-only ones. PasswordResetQuestion goes both ways.
    ''' </summary>
    Public Interface IMembershipView
        WriteOnly Property LoginUserInformation() As UserInformation
        WriteOnly Property LoginResult() As UserLogin
        WriteOnly Property IsExistingUser() As Boolean
        ReadOnly Property LoginName() As String
        ReadOnly Property NewPassword() As String
        ReadOnly Property PasswordResetAnswer() As String
        Property PasswordResetQuestion() As String
    End Interface
End Namespace
