' Stand-in for the SQL Server membership database: users (name = email) from App_Data/Users.xml, lockouts in memory.
Public Class FileMembershipProvider
    Inherits SqlMembershipProvider

    Private Shared ReadOnly Failures As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly LockedAt As New Dictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function FindUser(ByVal username As String) As XElement
        Return XElement.Load(Hosting.HostingEnvironment.MapPath("~/App_Data/Users.xml")).Elements().FirstOrDefault(Function(u) u.@name.Equals(username, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Unlike SqlMembershipProvider, failures here never expire after PasswordAttemptWindow, and
    ''' the password is compared as stored plain text.
    ''' </summary>
    Public Overrides Function ValidateUser(ByVal username As String, ByVal password As String) As Boolean
        Dim user As XElement = FindUser(username)
        SyncLock Failures
            If user Is Nothing OrElse LockedAt.ContainsKey(username) Then Return False
            If user.@password = password Then
                Failures.Remove(username)
                Return True
            End If
            Failures(username) = If(Failures.ContainsKey(username), Failures(username), 0) + 1
            If Failures(username) >= MaxInvalidPasswordAttempts Then LockedAt(username) = DateTime.Now
        End SyncLock
        Return False
    End Function

    ''' <summary>
    ''' userIsOnline is ignored here, whereas the SQL provider then updates the user's last-activity
    ''' time.
    ''' </summary>
    Public Overrides Function GetUser(ByVal username As String, ByVal userIsOnline As Boolean) As MembershipUser
        Dim user As XElement = FindUser(username)
        If user Is Nothing Then Return Nothing
        Dim lockedOut As DateTime
        SyncLock Failures
            LockedAt.TryGetValue(username, lockedOut)
        End SyncLock
        Return New MembershipUser(Name, user.@name, Nothing, user.@name, Nothing, Nothing, True, lockedOut > DateTime.MinValue, Nothing, Nothing, Nothing, Nothing, lockedOut)
    End Function

    Public Overrides Function UnlockUser(ByVal userName As String) As Boolean
        SyncLock Failures
            Failures.Remove(userName)
            Return LockedAt.Remove(userName)
        End SyncLock
    End Function
End Class
