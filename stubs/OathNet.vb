' Stand-in for OathNet, an OTP library that no registry here serves: only what otp.aspx.vb calls,
' handing the work on to Otp.NET.
Imports OtpNet

Namespace OathNet

    ' The secret, given as the Base32 text that authenticator apps take.
    Public Class Key
        Friend ReadOnly Bytes As Byte()

        Public Sub New(ByVal Secret As String)
            Bytes = Base32Encoding.ToBytes(Secret)
        End Sub
    End Class

    Public Class TimeBasedOtpGenerator
        Private ReadOnly Key As Key
        Private ReadOnly Digits As Integer

        Public Sub New(ByVal Key As Key, ByVal Digits As Integer)
            Me.Key = Key
            Me.Digits = Digits
        End Sub

        ' True when Otp is the RFC 6238 code (SHA-1) of Time or of a step within Span of it.
        Public Function ValidateOtp(ByVal Otp As String, ByVal Time As DateTime, ByVal Span As TimeSpan, ByVal StepSeconds As Integer) As Boolean
            Dim Steps As Integer = CInt(Math.Floor(Span.TotalSeconds / StepSeconds))
            Dim Matched As Long
            Return New Totp(Key.Bytes, StepSeconds, OtpHashMode.Sha1, Digits).VerifyTotp(Time, Otp, Matched, New VerificationWindow(Steps, Steps))
        End Function
    End Class

    Public Class CounterBasedOtpGenerator
        Private ReadOnly Key As Key
        Private ReadOnly Digits As Integer

        Public Sub New(ByVal Key As Key, ByVal Digits As Integer)
            Me.Key = Key
            Me.Digits = Digits
        End Sub

        ' The RFC 4226 code of Counter.
        Public Function GenerateOtp(ByVal Counter As Long) As String
            Return New Hotp(Key.Bytes, OtpHashMode.Sha1, Digits).ComputeHOTP(Counter)
        End Function
    End Class

End Namespace
