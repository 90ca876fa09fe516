Namespace MinoLix.Web.BusinessObjects
    Public Class UserLogin
        Public Enum Status
            Unknown
            Good
            InvalidCredentials
            MaximumInvalidPasswordAttemptExceeded
        End Enum

        Public Property LoginName As String
        Public Property Password As String
        ''' <summary>
        ''' MembershipPresenter.ExecuteUserLogin sets this after checking LoginName and Password.
        ''' Until then it holds Unknown, the enum's zero value.
        ''' </summary>
        Public Property LoginStatus As Status
    End Class

    Public Class UserInformation
    End Class
End Namespace
