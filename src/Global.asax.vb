Public Class AppGlobal
    Inherits HttpApplication

    ' Resets the profile's properties to their defaults.
    Public Shared Sub ClearWebsiteProfileProperties(ByVal profile As MinoLix.Profile)
        For Each p As System.Configuration.SettingsProperty In System.Web.Profile.ProfileBase.Properties
            profile(p.Name) = p.DefaultValue
        Next
    End Sub
End Class
