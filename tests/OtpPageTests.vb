Imports System.Net
Imports OtpNet
Imports Xunit

' What otp.aspx does, tried through the served site.
Public Class OtpPageTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' Base32 secret for every test user, so the codes computed here match what the page checks.
    ''' </summary>
    Private Const Secret As String = "JBFHX9CSUMMI2IFV"
    ''' <summary>
    ''' Run keeps list names and user ids apart from rows that other runs leave in the same
    ''' database.
    ''' </summary>
    Private Shared ReadOnly Run As String = DateTime.Now.Ticks.ToString
    ''' <summary>
    ''' Shared across test instances, so each AddUser call gets the next number and every UserID in
    ''' a run is distinct.
    ''' </summary>
    Private Shared Users As Integer = 0
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own list; RETURNING hands
    ''' the new id back as Query's first column.
    ''' </summary>
    Private ReadOnly ListID As Long = CLng(Site.Query("INSERT INTO PasswordLists (PasswordList) VALUES (@p0) RETURNING PasswordListID", "List " + Run)(0))

    Private Function AddUser(ByVal OTPType As Integer, ByVal Key As String, Optional ByVal ClockDrift As Integer = 0, Optional ByVal Counter As Integer = 0) As String
        Users += 1
        Dim UserID As String = "user" & Users & "_" & Run
        ' The values fill the table's columns in order, so key, OTP type (0 time-based, 1
        ' counter-based here), drift and counter must keep this order.
        Site.Query("INSERT INTO Users VALUES (@p0, 'Test', 'User', @p1, @p2, @p3, @p4)", UserID, Key, OTPType, ClockDrift, Counter)
        Return UserID
    End Function

    ' Signs UserID in through the sign-in stand-in and opens the page.
    Private Function SignIn(ByVal UserID As String) As Browser
        Dim Browser As New Browser
        Browser.Open(Browser.Open("/logon.aspx?UserID=" + UserID + "&PasswordListID=" & ListID).Headers.Location.ToString)
        Return Browser
    End Function

    Private Shared Function TimeBasedCode(ByVal Time As DateTime) As String
        ' Otp.NET defaults: 30-second steps, SHA-1, six digits.
        Return New Totp(Base32Encoding.ToBytes(Secret)).ComputeTotp(Time)
    End Function

    <Fact>
    Public Sub OpeningThePageShowsTheListOrSendsToSignIn()
        Dim Page As String = SignIn(AddUser(0, Secret)).Page
        Assert.Contains("List " + Run, Page)
        Assert.Contains("src=""images/bullet_key.png""", Page)
        Assert.Contains("Please authenticate to gain access to this Password List.", Page)
        Assert.Contains("<link href=""/css/styles.css"" rel=""stylesheet""", Page)

        ' A new Browser has no session, so the page redirects (302 Found) to sign-in instead of
        ' rendering.
        Dim Response = New Browser().Open("/otp.aspx")
        Assert.Equal(HttpStatusCode.Found, Response.StatusCode)
        Assert.StartsWith("/logon.aspx", Response.Headers.Location.ToString)
    End Sub

    <Fact>
    Public Sub TimeBasedLogonLetsTheRightCodeThroughAndAuditsEachAttempt()
        Dim UserID As String = AddUser(0, Secret)
        Dim Browser As Browser = SignIn(UserID)
        Browser.PostBack("LogonButton")
        ' The first button only sends back script that clicks the second; LogonButton2 checks the
        ' code.
        Assert.Contains("clickLogonButton2();", Browser.Page)

        ' A code from an hour ago is outside the accepted window, so it fails and is audited.
        Browser.PostBack("LogonButton2", TimeBasedCode(DateTime.UtcNow.AddHours(-1)))
        Assert.Contains("Login failed - One-Time Password is incorrect.", Browser.Page)

        Dim Response = Browser.PostBack("LogonButton2", TimeBasedCode(DateTime.UtcNow))
        Assert.Equal("/passwords/shared/viewpasswords.aspx?PasswordListID=" & ListID, Response.Headers.Location.ToString)
        Browser.Open(Response.Headers.Location.ToString)
        Assert.Contains("PasswordListAuthenticated = True", Browser.Page)
        Dim Said As String = "Test User (" + UserID + ") {0} (One-Time Password) to the Password List called 'List " + Run + "'."
        ' ListID is unique to this instance, so exactly these two rows exist, failure first by
        ' AuditID.
        Assert.Equal({String.Format(Said, "failed to authenticate"), String.Format(Said, "successfully authenticated")},
                     Site.Query("SELECT Description FROM Auditing WHERE PasswordListID = @p0 ORDER BY AuditID", ListID))

        ' five incorrect codes lock the session out, even of the right code
        Browser = SignIn(AddUser(0, Secret))
        For Attempt As Integer = 1 To 5
            Browser.PostBack("LogonButton2", TimeBasedCode(DateTime.UtcNow.AddHours(-1)))
        Next
        ' After five wrong codes, even the right code gets 200 OK with the lockout message, not
        ' the 302 redirect that a success gives.
        Assert.Equal(HttpStatusCode.OK, Browser.PostBack("LogonButton2", TimeBasedCode(DateTime.UtcNow)).StatusCode)
        Assert.Contains("Login failed - too many incorrect One-Time Passwords.", Browser.Page)
    End Sub

    <Fact>
    Public Sub CounterBasedLogonLooksAheadWithinTheWindowAndStoresTheCounter()
        Dim UserID As String = AddUser(1, Secret, Counter:=10)
        Dim Browser As Browser = SignIn(UserID)
        Dim Hotp As New Hotp(Base32Encoding.ToBytes(Secret))

        ' With stored counter 10, the code for 21 is refused and the code for 13 is accepted, so
        ' look-ahead reaches at least three counters but not eleven.
        Browser.PostBack("LogonButton2", Hotp.ComputeHOTP(21))
        Assert.Contains("Login failed - One-Time Password is incorrect.", Browser.Page)

        Assert.Equal(HttpStatusCode.Found, Browser.PostBack("LogonButton2", Hotp.ComputeHOTP(13)).StatusCode)
        ' The matched counter itself, 13, is stored; SQLite hands it back as a Long.
        Assert.Equal(13L, Site.Query("SELECT HOTPUserCounter FROM Users WHERE UserID = @p0", UserID)(0))
    End Sub

    <Fact>
    Public Sub UserWithNoSecretKeyIsTold()
        ' Site.Query turns Nothing into DBNull, so the key column is NULL.
        Dim Browser As Browser = SignIn(AddUser(0, Nothing))
        Browser.PostBack("LogonButton")
        Assert.Contains("Status: No Secret Key for your account.", Browser.Page)
    End Sub

    <Fact>
    Public Sub SixTimerTicksAfterAFailureBringBackAwaitingLogin()
        Dim Browser As Browser = SignIn(AddUser(0, Secret))
        Browser.PostBack("LogonButton2", TimeBasedCode(DateTime.UtcNow.AddHours(-1)))
        For Tick As Integer = 1 To 5
            Browser.PostBack("Timer1")
        Next
        ' After five ticks the failure message still shows; the sixth tick brings back the waiting
        ' status.
        Assert.Contains("Login failed - One-Time Password is incorrect.", Browser.Page)
        Browser.PostBack("Timer1")
        Assert.Contains("Status: Awaiting Login", Browser.Page)
    End Sub

    ' Stored drift, where the code's time lies (seconds from now), and the drift stored after the logon, in minutes.
    <Theory>
    <InlineData(0, 210, 2)>
    <InlineData(2, 270, 2)>
    Public Sub TimeBasedLogonStoresAClockDriftOnlyTwoOrMoreMinutesPastTheStoredOne(ByVal Stored As Integer, ByVal Seconds As Integer, ByVal Expected As Long)
        ' Stored 0 with a code 210 seconds ahead stores 2; stored 2 with a code 270 seconds ahead
        ' leaves 2.
        Dim UserID As String = AddUser(0, Secret, ClockDrift:=Stored)
        Dim Browser As Browser = SignIn(UserID)
        ' Found shows that a code minutes ahead of the server clock still signs in.
        Assert.Equal(HttpStatusCode.Found, Browser.PostBack("LogonButton2", TimeBasedCode(DateTime.UtcNow.AddSeconds(Seconds))).StatusCode)
        Assert.Equal(Expected, Site.Query("SELECT TOTPClockDrift FROM Users WHERE UserID = @p0", UserID)(0))
    End Sub

End Class
