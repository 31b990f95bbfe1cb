Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Collections.Generic

Imports Telerik
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Grid
Imports System.Drawing
Imports Passwordstate

Partial Class passwords_auth_otp
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ' timer ticks since the status changed, in the view state: each browser's page counts its own
    Public Property Counter As Integer
        Get
            ' A missing view state entry converts to 0 here, so counting starts from zero on a
            ' fresh page.
            Return ViewState("Counter")
        End Get
        Set(value As Integer)
            ViewState("Counter") = value
        End Set
    End Property

    ' incorrect codes after which this session's logons to password lists are refused
    Const MaxLoginFailures As Integer = 5

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' Runs only on the first request; later postbacks from the timer and buttons skip this
            ' setup.
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine + Common.ReturnCSSStyling()

            DescriptionLabel.Text = "Please authenticate to gain access to this Password List."

            ' Fills TitleLabel, whose text is read again by the success and failure audit messages
            ' in both validation methods.
            QueryPasswordListOptions()

            ' An empty file name keeps the page's default logo.
            If Session("DialogLogoFileName").ToString <> "" Then
                Logo.Attributes("src") = "/images/logos/" + Session("DialogLogoFileName").ToString
            End If
        End If
    End Sub


    Public Sub QueryPasswordListOptions()
        Dim DR As DataRow
        Dim IDs(0) As String
        ' The access query takes an array, so the single list ID from the session is wrapped in a
        ' one-element array.
        IDs(0) = Session("PasswordListID")
        Dim DT1 As New DataTable
        DT1 = Passwordstate.PasswordList.QueryPasswordListAccess(IDs)

        If DT1.Rows.Count <> 0 Then
            ' If several rows come back, each overwrites the title and image, so the last row
            ' decides what is shown.
            For Each DR In DT1.Rows
                ' The list name is HTML-encoded before display; the audit text later reuses this
                ' encoded form.
                TitleLabel.Text = HttpUtility.HtmlEncode(DR("PasswordList").ToString)
                If DR("ImageFileName").ToString <> "" Then
                    TitleImage.ImageUrl = "~/images/lookupimages/" + DR("ImageFileName").ToString
                Else
                    TitleImage.ImageUrl = "~/images/bullet_key.png"
                End If
            Next
        End If
        DT1.Dispose()
    End Sub


    Protected Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Counter = Counter + 1
        ' Six ticks after the last reset, the red error status returns to grey "Awaiting Login"
        ' and the timer stops until the next error re-enables it.
        If Counter = 6 Then
            StatusLabel.Text = "Status: Awaiting Login"
            StatusLabel.ForeColor = Color.FromArgb(119, 119, 119)
            Timer1.Enabled = False
            Counter = 0
            OneTimePassword.Focus()
        End If
    End Sub


    Protected Sub LogonButton_Click(sender As Object, e As EventArgs) Handles LogonButton.Click

        ' if user does not have a secret key - then return with error message
        If Not CheckOneTimePasswordSecretKeyExists() Then
            StatusLabel.Text = "Status: No Secret Key for your account."
            ' Resetting the tick count gives the error message the full six ticks before the timer
            ' clears it.
            Counter = 0
            StatusLabel.ForeColor = Drawing.Color.Red
            Timer1.Enabled = True
            Exit Sub
        End If

        ' logon
        Dim script As String = "clickLogonButton2();"
        ' No code is checked in this handler; the startup script runs in the browser after this
        ' postback, and validation of the entered code happens in LogonButton2_Click.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CloseWindow", script, True)

    End Sub


    Protected Sub LogonButton2_Click(sender As Object, e As EventArgs) Handles LogonButton2.Click

        ' Once five failures are recorded, every attempt is refused before any code is checked;
        ' the count is reset only by a successful validation, which this early exit prevents on
        ' this page.
        If Session("LoginFailureCount") >= MaxLoginFailures Then
            StatusLabel.Text = "Login failed - too many incorrect One-Time Passwords."
            StatusLabel.ForeColor = Drawing.Color.Red
            Exit Sub
        End If

        ' OTPType "0" or "2" selects time-based codes; any other value falls through to
        ' counter-based codes.
        If System.Web.HttpContext.Current.Session("OTPType") = "0" Or System.Web.HttpContext.Current.Session("OTPType") = "2" Then
            TOTPAuthentication()
        Else
            HOTPAuthentication()
        End If

        ' we do a final check here to see if the user authenticated. 
        If Session("PasswordListAuthenticated_" & Session("PasswordListID")) = True Then
            ' Forwards the current query string unchanged to the password view page.
            Response.Redirect("/passwords/shared/viewpasswords.aspx?" + Request.QueryString.ToString)
        End If

    End Sub


    Public Sub TOTPAuthentication()
        Dim ErrorMessage As String = ""
        Dim ValidPassword As Boolean = False
        Dim TOTPMaxClockDrift As Integer

        TOTPMaxClockDrift = Session("TOTPMaxClockDrift")

        ' clock drift:   stores the amount of clock drift for the user's device
        Dim ClockDrift As Integer = Session("TOTPClockDrift")

        ' time step:   stores the current interval being used by the system
        Dim TimeStep As Integer = Session("TOTPTimeStep")

        Dim i As Integer
        ' Tries drift values from the stored drift up to stored drift plus the maximum, each
        ' counted in minutes; e.g. stored drift 2 and maximum 3 try 2, 3, 4 and 5, i.e. 120 to 300
        ' seconds ahead.
        For i = (0 + ClockDrift) To (TOTPMaxClockDrift + ClockDrift)
            ValidPassword = TOTPPasswordValid(TimeStep, (i * 60))
            If ValidPassword Then
                ' A match at the stored drift or one step past it leaves the stored value alone; a
                ' match further out saves the new drift so later logons start their search there.
                If i = ClockDrift Or i = ClockDrift + 1 Then
                Else
                    Authenticate.UpdateUsersTOTPClockDrift(Session("UserID"), i.ToString)
                End If
                ValidPassword = True
                Exit For
            End If
        Next

        If ValidPassword Then
            ' The flag is keyed by list ID, so passing here unlocks only this password list for
            ' the session.
            Session("PasswordListAuthenticated_" & Session("PasswordListID")) = True
            Session("LoginFailureCount") = 0
            Audit.AddAuditing("Password List Authentication", Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ") successfully authenticated (One-Time Password) to the Password List called '" & TitleLabel.Text & "'.", Session("PasswordListID"), 0)
        Else
            ErrorMessage = "Login failed - One-Time Password is incorrect."
            StatusLabel.Text = HttpUtility.HtmlEncode(ErrorMessage)
            StatusLabel.ForeColor = Drawing.Color.Red
            Timer1.Enabled = True
            Session("PasswordListAuthenticated_" & Session("PasswordListID")) = False
            ' Each failure raises the session count checked against MaxLoginFailures at the start
            ' of LogonButton2_Click.
            Session("LoginFailureCount") += 1
            Audit.AddAuditing("Password List Authentication", System.Web.HttpContext.Current.Session("FirstName") & " " & System.Web.HttpContext.Current.Session("Surname") & " (" & System.Web.HttpContext.Current.Session("UserID") & ") failed to authenticate (One-Time Password) to the Password List called '" & TitleLabel.Text & "'.", Session("PasswordListID"), 0)
            Counter = 0
            StatusLabel.ForeColor = Drawing.Color.Red
            Timer1.Enabled = True
        End If
    End Sub


    Function TOTPPasswordValid(ByVal TimeStep As Integer, ByVal ClockDrift As Integer) As Boolean
        ' The secret is read again on every call, so once for each drift value tried by
        ' TOTPAuthentication.
        Dim Secret As String = Authenticate.QueryOTPSecretKey(Session("UserID"))
        Dim ResyncOTP As String
        Dim ValidPassword As Boolean = False
        Dim ReSyncWindowSize As Integer = 0

        ResyncOTP = OneTimePassword.Text
        Dim k = New OathNet.Key(Secret)
        ' Time-based codes are always checked as six digits, unlike the counter-based path, which
        ' takes its digit count from the session.
        Dim otpDigits As Integer = 6
        Dim otpGen = New OathNet.TimeBasedOtpGenerator(k, otpDigits)

        ReSyncWindowSize = 60
        ' The reference time is the current UTC time moved forward by the drift in seconds passed
        ' from TOTPAuthentication.
        Dim time = Common.GetCurrentDateTime.ToUniversalTime.AddSeconds(ClockDrift)

        Dim tps As TimeSpan = TimeSpan.FromSeconds(TimeStep)

        ' Samples nine instants from 60 seconds before to 60 seconds after the drifted time in
        ' 15-second steps; the first accepted sample ends the loop.
        For i As Integer = -ReSyncWindowSize To ReSyncWindowSize Step 15
            ValidPassword = otpGen.ValidateOtp(ResyncOTP, time.AddSeconds(i), tps, TimeStep)
            If ValidPassword = True Then
                Exit For
            End If
        Next
        Return ValidPassword
    End Function

    Public Sub HOTPAuthentication()
        Dim ErrorMessage As String = ""
        Dim Secret As String = Authenticate.QueryOTPSecretKey(Session("UserID"))
        Dim ValidPassword As Boolean = False
        Dim ResyncOTP As String
        Dim PasswordFound As Boolean = False
        Dim ResyncCounter As Integer = 0
        Dim ReSyncWindowSize As Integer = 0

        ResyncOTP = OneTimePassword.Text
        Dim k = New OathNet.Key(Secret)
        ' The digit count comes from the session, so generated codes match the length the user's
        ' device produces.
        Dim otpDigits As Integer = Session("HOTPOTPDigits")
        Dim otpGen As OathNet.CounterBasedOtpGenerator
        Dim password2 As String = ""

        ' set the windows size variable
        ReSyncWindowSize = Session("HOTPLookAheadWindowSize")

        ' set user counter variable
        Dim UserCounter As Integer = Session("HOTPUserCounter")

        ' lets now loop as we look-ahead to find the next available code/password
        For ResyncCounter = (0 + UserCounter) To (ReSyncWindowSize + UserCounter)
            If Not PasswordFound Then
                otpGen = New OathNet.CounterBasedOtpGenerator(k, otpDigits)
                password2 = otpGen.GenerateOtp(ResyncCounter)
                If ResyncOTP = password2 Then
                    ValidPassword = True
                    PasswordFound = True
                    ' The counter that produced the match is saved as the user's counter, so the
                    ' next logon's search begins from it.
                    Authenticate.UpdateUsersHOTPCounter(Session("UserID"), ResyncCounter.ToString)
                    Exit For
                End If
            End If
        Next

        If ValidPassword Then
            Session("PasswordListAuthenticated_" & Session("PasswordListID")) = True
            Session("LoginFailureCount") = 0
            Audit.AddAuditing("Password List Authentication", Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ") successfully authenticated (One-Time Password) to the Password List called '" & TitleLabel.Text & "'.", Session("PasswordListID"), 0)
        Else
            ErrorMessage = "Login failed - One-Time Password is incorrect."
            StatusLabel.Text = HttpUtility.HtmlEncode(ErrorMessage)
            StatusLabel.ForeColor = Drawing.Color.Red
            Timer1.Enabled = True
            Session("PasswordListAuthenticated_" & Session("PasswordListID")) = False
            Session("LoginFailureCount") += 1
            Audit.AddAuditing("Password List Authentication", System.Web.HttpContext.Current.Session("FirstName") & " " & System.Web.HttpContext.Current.Session("Surname") & " (" & System.Web.HttpContext.Current.Session("UserID") & ") failed to authenticate (One-Time Password) to the Password List called '" & TitleLabel.Text & "'.", Session("PasswordListID"), 0)
            ' As in the time-based path, resetting the tick count and enabling the timer lets the
            ' error show for six ticks before the status reverts.
            Counter = 0
            StatusLabel.ForeColor = Drawing.Color.Red
            Timer1.Enabled = True
        End If
    End Sub


    Public Function CheckOneTimePasswordSecretKeyExists() As Boolean
        ' The result depends only on whether the stored secret compares equal to an empty string;
        ' the key itself is not validated here.
        Dim ReturnValue As Boolean = False

        'Check if the user has a Secret Key stored in the database
        If Authenticate.QueryOTPSecretKey(Session("UserID")) = "" Then
            ReturnValue = False
        Else
            ReturnValue = True
        End If

        Return ReturnValue
    End Function

End Class
