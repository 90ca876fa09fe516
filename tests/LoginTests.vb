' MAIL_LOG is the file where the site's SMTP server prints each mail.
Public Class LoginTests
    Private Const Page As String = "http://127.0.0.1:8080/Obsalia/Login.aspx"
    ''' <summary>
    ''' Redirects and cookies are turned off so that tests can check the Location and Set-Cookie
    ''' headers themselves, and no session carries over between requests.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient(New HttpClientHandler() With {.AllowAutoRedirect = False, .UseCookies = False})

    ''' <summary>
    ''' Sends a GET of the page plus query. With the defaults it sends a desktop User-Agent, but a
    ''' caller that passes another header, such as Referer, sends no User-Agent at all.
    ''' </summary>
    Private Shared Function Fetch(ByVal query As String, Optional ByVal header As String = "User-Agent", Optional ByVal value As String = "Mozilla/5.0 (X11; Linux x86_64)") As HttpResponseMessage
        Dim request As New HttpRequestMessage(HttpMethod.Get, Page + query)
        request.Headers.TryAddWithoutValidation(header, value)
        Return Client.Send(request)
    End Function

    ' Posts the page back with its hidden fields and the given name, value pairs; returns the headers and the page.
    Private Shared Function PostBack(ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        ' Copies the hidden fields whose names start with two underscores, such as __VIEWSTATE,
        ' from a fresh GET, so the post is accepted as a postback of that page.
        For Each m As Match In Regex.Matches(Fetch("").Content.ReadAsStringAsync().Result, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(m.Groups(1).Value) = m.Groups(2).Value
        Next
        ' fields holds name and value pairs, so its length must be even. A pair overrides a hidden
        ' field of the same name, as PageErrorIsMailed does with __VIEWSTATE.
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Dim response As HttpResponseMessage = Client.PostAsync(Page, New FormUrlEncodedContent(form)).Result
        ' Headers come first so that Location and the AUTH cookie can be checked in the same
        ' string as the page.
        Return response.Headers.ToString() + response.Content.ReadAsStringAsync().Result
    End Function

    Private Shared Function LogIn(ByVal email As String, ByVal password As String) As String
        Return PostBack("txtEmail", email, "txtPassword", password, "btnLogin", "Log in")
    End Function

    Private Shared Function ForgotPassword(ByVal email As String) As String
        ' Posting the link button's ID as __EVENTTARGET raises its click, just as the page's own
        ' __doPostBack would.
        Return PostBack("txtEmail", email, "__EVENTTARGET", "lbtnForgotPassword")
    End Function

    ''' <summary>
    ''' Returns the whole log, including mails from earlier tests, so assertions match patterns
    ''' rather than only the latest mail.
    ''' </summary>
    Private Shared Function Mail() As String
        Return File.ReadAllText(Environment.GetEnvironmentVariable("MAIL_LOG"))
    End Function

    <Fact>
    Public Sub PageOpensWithTitleAndWatermarks()
        Dim html As String = Fetch("").Content.ReadAsStringAsync().Result
        Assert.Matches("<title>\s*Obsalia - Login\s*</title>", html)
        Assert.Contains("placeholder=""Email address""", html)
        Assert.Contains("placeholder=""Password""", html)
        Assert.DoesNotContain("unable to locate", html)
    End Sub

    <Fact>
    Public Sub AnEmptyTypParameterShowsTheNotFoundMessage()
        Assert.Contains("unable to locate your information", Fetch("?typ=").Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub PhonesGoToTheMobileLoginUnlessTheyAskNotTo()
        Const Phone As String = "Mozilla/5.0 (iPhone; CPU iPhone OS 17_0 like Mac OS X)"
        ' An iPhone agent is redirected to the mobile login. Adding an empty mobile parameter
        ' keeps it on this page with 200 OK.
        Assert.Equal("/mobile/obsalia/login.aspx", Fetch("", "User-Agent", Phone).Headers.Location.ToString())
        Assert.Equal(HttpStatusCode.OK, Fetch("?mobile=", "User-Agent", Phone).StatusCode)
    End Sub

    <Fact>
    Public Sub CydetecReferrerGoesToItsLoginWithTheQuery()
        ' The expected target differs in case from the referrer's path, and the query ?a=1 is
        ' carried over.
        Assert.Equal("/CydeTec/Login.aspx?a=1", Fetch("?a=1", "Referer", "http://localhost/CyDeTec/Home.aspx").Headers.Location.ToString())
    End Sub

    <Fact>
    Public Sub KnownUserLogsInWithSpacesAroundTheCredentials()
        ' The padding shows that both fields are trimmed before validation.
        Dim answer As String = LogIn(" ann@example.com ", " ann-Secret1 ")
        Assert.Contains("Location: /Obsalia/User/Dashboard.aspx", answer)
        ' "AUTH=" followed by a word character means a non-empty forms cookie was set.
        Assert.Matches("AUTH=\w", answer)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrUnknownEmailIsRefused()
        For Each answer As String In {LogIn("ann@example.com", "wrong"), LogIn("nobody@example.com", "ann-Secret1")}
            Assert.Contains("The email address or password you entered is incorrect.", answer)
            Assert.DoesNotContain("AUTH=", answer)
        Next
    End Sub

    <Fact>
    Public Sub FiveWrongPasswordsLockTheUserOut()
        ' The test expects five failures to reach the lockout limit. The sixth attempt, even with
        ' bob's correct password, must then report the lockout.
        For i As Integer = 1 To 5
            LogIn("bob@example.info", "wrong")
        Next
        Assert.Contains("exceeded the number of invalid password attempts", LogIn("bob@example.info", "bob-Secret1"))
    End Sub

    <Fact>
    Public Sub ForgotPasswordMailsAResetLink()
        Assert.Contains("Email Sent", ForgotPassword("bob@example.info"))
        Assert.Matches("To: bob@example.info[\s\S]*ticket=\S", Mail())
    End Sub

    <Fact>
    Public Sub ForgotPasswordForAnUnknownEmailSendsNoMail()
        Assert.Contains("Process Error", ForgotPassword("nobody@example.com"))
        Assert.DoesNotContain("nobody@", Mail())
    End Sub

    <Fact>
    Public Sub ForgotPasswordNeedsAWellFormedEmail()
        For Each email As String In {"", "ann@example"}
            Dim html As String = ForgotPassword(email)
            Assert.Contains("A valid email address is required.", html)
            ' msgBox_pnlPopup is the popup panel's client ID. Its absence shows that validation
            ' stopped the request before any popup appeared.
            Assert.DoesNotContain("msgBox_pnlPopup", html)
        Next
    End Sub

    <Fact>
    Public Sub PageErrorIsMailed()
        ' A tampered view state makes the postback fail. The error mail must then name the page
        ' URL and an exception.
        PostBack("__VIEWSTATE", "tampered")
        Assert.Matches("To: errors@example.com[\s\S]*Obsalia/Login.aspx[\s\S]*Exception", Mail())
    End Sub
End Class
