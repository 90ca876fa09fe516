Imports System.Text.RegularExpressions

Namespace MinoLix.Web.UI
    ' Tells phone and tablet browsers by their user agent.
    Public Class DeviceDetector
        Public Function IsMobileDevice(ByVal userAgent As String) As Boolean
            Return Regex.IsMatch(userAgent, "iPhone|iPad|iPod|Android|Windows Phone|BlackBerry|Opera Mini|Mobile", RegexOptions.IgnoreCase)
        End Function
    End Class
End Namespace
