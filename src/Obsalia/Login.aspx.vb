' Serves a sign-in page that may send visitors elsewhere before showing anything. Init redirects
' based on the referrer, and Load, on the first GET only, redirects mobile browsers. The page is
' the view for two presenters that Init creates. The login button hands a UserLogin to the
' membership presenter, which answers by setting LoginResult, and that setter turns the outcome
' into a redirect or an error message. The forgot-password link looks up the membership user,
' stores its user name behind LoginName and then asks the reset presenter to send a ticket.
Imports MinoLix.Web.Views
Imports MinoLix.Web.UI
Imports System.Web
Imports MinoLix.Web.Presenters
Imports MinoLix.Web.BusinessObjects
Imports System.Text.RegularExpressions
Imports System.Web.Security

Partial Public Class Login
    Inherits BasePage
    Implements System.Web.SessionState.IRequiresSessionState, IMembershipView, IResetPasswordView
    ''' <summary>
    ''' Both presenters are built in Init with this page as their view, so they exist before any
    ''' click handler runs.
    ''' </summary>
    Private presenter As MembershipPresenter
    Private rpPresenter As ResetPasswordPresenter
    Private _isExistingUser As Boolean
    Private _loginName As String
    Private _newPassword As String
    Private _passwordResetAnswer As String
    Private _passwordResetQuestion As String
    Private _resetPasswordResult As String
    Private _ticket As String

    ''' <summary>
    ''' Casts the request's profile to the site profile type, which ProcessLoginResult clears after
    ''' a good login.
    ''' </summary>
    Protected ReadOnly Property Profile() As MinoLix.Profile
        Get
            Return CType(Context.Profile, MinoLix.Profile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance

        End Get
    End Property


    Public WriteOnly Property LoginUserInformation() As UserInformation Implements IMembershipView.LoginUserInformation
        Set(ByVal value As MinoLix.Web.BusinessObjects.UserInformation)

        End Set
    End Property

    ''' <summary>
    ''' The presenter reports the login outcome by setting this, so the assignment alone runs the
    ''' redirect or error handling.
    ''' </summary>
    Public WriteOnly Property LoginResult() As UserLogin Implements IMembershipView.LoginResult
        Set(ByVal value As UserLogin)
            ProcessLoginResult(value)
        End Set
    End Property

    Public WriteOnly Property IsExistingUser() As Boolean Implements IMembershipView.IsExistingUser
        Set(ByVal value As Boolean)
            Me._isExistingUser = value
        End Set
    End Property

    ''' <summary>
    ''' Only the forgot-password handler fills the field behind this, using the user name found in
    ''' membership rather than the typed text.
    ''' </summary>
    Public ReadOnly Property LoginName() As String Implements IMembershipView.LoginName
        Get
            Return _loginName
        End Get
    End Property

    Public ReadOnly Property NewPassword() As String Implements IMembershipView.NewPassword
        Get
            Return _newPassword
        End Get
    End Property

    Public ReadOnly Property PasswordResetAnswer() As String Implements IMembershipView.PasswordResetAnswer
        Get
            Return _passwordResetAnswer
        End Get
    End Property

    ''' <summary>
    ''' One property serves both view interfaces, so a question set through either one is seen
    ''' through the other.
    ''' </summary>
    Public Property PasswordResetQuestion() As String Implements IMembershipView.PasswordResetQuestion, IResetPasswordView.PasswordResetQuestion
        Get
            Return _passwordResetQuestion
        End Get
        Set(ByVal value As String)
            _passwordResetQuestion = value
        End Set
    End Property

    Public Property ResetPasswordResult() As String Implements IResetPasswordView.ResetPasswordResult
        Get
            Return _resetPasswordResult
        End Get
        Set(ByVal value As String)
            _resetPasswordResult = value
        End Set
    End Property

    Public ReadOnly Property Ticket() As String Implements IResetPasswordView.Ticket
        Get
            Return _ticket
        End Get
    End Property

    ''' <summary>
    ''' Sets the page name before sending the last server error, so the report carries it.
    ''' </summary>
    Protected Sub Login_Error(sender As Object, e As System.EventArgs) Handles Me.Error
        Dim ex As Exception = Server.GetLastError()
        Diagnostics.CurrentContext.PageName = "Obsalia/Login.aspx"
        Diagnostics.CurrentContext.SendErrorEmail(ex)
    End Sub


    ''' <summary>
    ''' Hiding the label here means it shows only when a later step in the same request turns it
    ''' back on.
    ''' </summary>
    Protected Sub Login_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        presenter = New MembershipPresenter(Me)
        rpPresenter = New ResetPasswordPresenter(Me)

        lblLoginError.Visible = False

        If Not System.Web.HttpContext.Current.Request.UrlReferrer Is Nothing Then
            If System.Web.HttpContext.Current.Request.UrlReferrer.AbsolutePath.ToLower().Contains("cydetec") Then
                ' This runs on every request, before Load. A referrer path containing "cydetec"
                ' in any case sends the visitor to that login, and the current query string goes
                ' along. An empty query string leaves a trailing "?".
                System.Web.HttpContext.Current.Response.Redirect("~/CydeTec/Login.aspx?" + System.Web.HttpContext.Current.Request.QueryString.ToString())

            End If
        End If
    End Sub

    Protected Sub Login_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The configured site name and "Login" are joined with no separator.
        Page.Title = System.Configuration.ConfigurationManager.AppSettings("WebSiteName") + "Login"

        ' When typ has any value, even an empty one, the not-found message shows, on postbacks as
        ' well.
        If System.Web.HttpContext.Current.Request.QueryString.Get("typ") IsNot Nothing Then
            lblLoginError.Visible = True
            lblLoginError.Text = "Sorry! We’re unable to locate your information in our system. Please try again or, if you’d like to speak with the support team, call 1-800-555-0100."
        End If

        ' Mobile detection runs only on the first GET and is skipped whenever the query string has
        ' a mobile key, which lets a mobile device stay here. The user-agent detector is tried
        ' only when the browser capability says no and a User-Agent header exists.
        If Not Page.IsPostBack Then
            If Request.QueryString("mobile") Is Nothing Then
                If Request.Browser.Item("IsMobileDevice") Then
                    Response.Redirect("~/mobile/obsalia/login.aspx")
                ElseIf Request.Headers("User-Agent") IsNot Nothing Then
                    Dim dc As New DeviceDetector()
                    If dc.IsMobileDevice(Request.UserAgent) Then
                        Response.Redirect("~/mobile/obsalia/login.aspx")
                    End If
                End If
            End If
        End If

    End Sub

    Protected Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Dim ul As New UserLogin()
        ' Both fields are trimmed, so spaces at the ends of a password are dropped before the
        ' presenter sees it.
        ul.LoginName = txtEmail.Text.Trim()
        ul.Password = txtPassword.Text.Trim()
        ul.LoginStatus = UserLogin.Status.Unknown

        presenter.ExecuteUserLogin(ul)

    End Sub

    Protected Sub lbtnForgotPassword_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Not String.IsNullOrEmpty(txtEmail.Text.Trim()) Then
            Dim emailRegex As New Regex("^([\w\.\-]+)@([\w\-]+)((\.(\w){2,})+)$")

            If (emailRegex.IsMatch(txtEmail.Text.Trim())) Then
                ' The lookup does not mark the user online. A well-formed address with no user
                ' gets a generic error popup, and Exit Sub keeps the label message from also
                ' showing.
                Dim user As MembershipUser = Membership.GetUser(txtEmail.Text.Trim(), False)
                If user IsNot Nothing Then
                    _loginName = user.UserName
                    rpPresenter.SendPasswordResetTicket()
                    msgBox.ShowPopup(GenericPopup.PopUpButton.OK, popupIcon:=GenericPopup.PopUpIcon.Information, popupTitle:="Email Sent", popupBody:="An email containing password reset instruction has been sent to " + txtEmail.Text.Trim() + ".", modalPopupWidth:=GenericPopup.PopUpWidth.Width400px)
                Else
                    msgBox.ShowPopup(GenericPopup.PopUpButton.OK, popupIcon:=GenericPopup.PopUpIcon.Information, popupTitle:="Process Error", popupBody:="There was a problem processing your request, please try again.", modalPopupWidth:=GenericPopup.PopUpWidth.Width400px)
                End If
                Exit Sub
            End If
        End If

        lblLoginError.Text = "A valid email address is required."
        lblLoginError.Visible = True
    End Sub

    Protected Sub ProcessLoginResult(ByVal loginResult As UserLogin)
        ' On Good, the redirect passes False and then calls CompleteRequest, so the rest of the
        ' pipeline is skipped without ending the thread. Lockout gets its own text, and every
        ' other status, Unknown included, gets the incorrect-credentials message.
        If loginResult.LoginStatus = UserLogin.Status.Good Then
            AppGlobal.ClearWebsiteProfileProperties(Profile)
            System.Web.HttpContext.Current.Response.Redirect("~/Obsalia/User/Dashboard.aspx", False)
            System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()

        ElseIf loginResult.LoginStatus = UserLogin.Status.MaximumInvalidPasswordAttemptExceeded Then
            lblLoginError.Text = "You have exceeded the number of invalid password attempts. Please wait 10 minutes before trying again or follow the forgot password link below."
            lblLoginError.Visible = True
        Else
            lblLoginError.Text = "The email address or password you entered is incorrect."
            lblLoginError.Visible = True
        End If
    End Sub

    Private Function IsValidEmailAddress(ByVal emailAddress As String) As Boolean
        Dim pattern As String = "^\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*"
        Dim rgx As New Regex(pattern)
        Return rgx.IsMatch(emailAddress)
    End Function

End Class
