' The current request's error reporting, which mails the site's ErrorEmail address.
Public Class Diagnostics
    Public Property PageName As String

    ''' <summary>
    ''' One Diagnostics object is created per request on first use and kept in HttpContext.Items. A
    ''' PageName set earlier in the request is therefore seen by SendErrorEmail. This needs a
    ''' current HttpContext.
    ''' </summary>
    Public Shared ReadOnly Property CurrentContext() As Diagnostics
        Get
            If HttpContext.Current.Items("Diagnostics") Is Nothing Then HttpContext.Current.Items("Diagnostics") = New Diagnostics()
            Return HttpContext.Current.Items("Diagnostics")
        End Get
    End Property

    Public Sub SendErrorEmail(ByVal ex As Exception)
        SendMail(Configuration.ConfigurationManager.AppSettings("ErrorEmail"), "Error on " + PageName, "Page: " + PageName + vbCrLf + "URL: " + HttpContext.Current.Request.Url.ToString() + vbCrLf + ex.ToString())
    End Sub

    ''' <summary>
    ''' SmtpClient is built without arguments and MailMessage gets no From, so the host and sender
    ''' come from the application's mail configuration. A failed send throws to the caller.
    ''' </summary>
    Public Shared Sub SendMail(ByVal toAddress As String, ByVal subject As String, ByVal body As String)
        Dim message As New MailMessage() With {.Subject = subject, .Body = body}
        message.To.Add(toAddress)
        Using client As New SmtpClient()
            client.Send(message)
        End Using
    End Sub
End Class
