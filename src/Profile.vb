Namespace MinoLix
    ' The visitor's profile, which web.config's profile inherits.
    Public Class Profile
        Inherits System.Web.Profile.ProfileBase
    End Class
End Namespace
