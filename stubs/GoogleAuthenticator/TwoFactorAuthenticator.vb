' Stand-in for the GoogleAuthenticator package (Google.Authenticator), which no registry serves here. It holds
' only what SecurityHelper calls: GenerateSetupCode (the setup key and a QR code of the otpauth link) and
' ValidateTwoFactorPIN, handing the one-time-password work on to Otp.NET and the QR image to QRCoder.
Imports System.Text
Imports OtpNet
Imports QRCoder

Namespace Google.Authenticator

    ''' <summary>What an authenticator app needs to be set up: the key to type in and the QR code to scan.</summary>
    Public Class SetupCode
        Public Property Account As String
        Public Property ManualEntryKey As String
        ''' <summary>A PNG data URI ("data:image/png;base64,...") of the otpauth link.</summary>
        Public Property QrCodeSetupImageUrl As String
    End Class

    ''' <summary>Time-based one-time passwords (RFC 6238: 30-second steps, 6 digits, SHA-1).</summary>
    Public Class TwoFactorAuthenticator

        ''' <summary>Steps either side of now that a PIN may come from, for clock drift and typing time.</summary>
        Private Const DRIFT_STEPS As Integer = 1

        Public Function GenerateSetupCode(issuer As String, accountTitleNoSpaces As String, accountSecretKey As String, secretIsBase32 As Boolean, Optional qrPixelsPerModule As Integer = 3) As SetupCode
            Dim manualEntryKey As String = Base32Encoding.ToString(KeyBytes(accountSecretKey, secretIsBase32)).TrimEnd("="c)
            Dim account As String = accountTitleNoSpaces.Replace(" ", "")
            Dim label As String = If(String.IsNullOrEmpty(issuer), account, $"{issuer}:{account}")
            Dim link As String = $"otpauth://totp/{Uri.EscapeDataString(label)}?secret={manualEntryKey}"
            If Not String.IsNullOrEmpty(issuer) Then link &= $"&issuer={Uri.EscapeDataString(issuer)}"

            Dim png As Byte()
            Using generator As New QRCodeGenerator()
                Using data As QRCodeData = generator.CreateQrCode(link, QRCodeGenerator.ECCLevel.M)
                    png = New PngByteQRCode(data).GetGraphic(qrPixelsPerModule)
                End Using
            End Using

            Return New SetupCode With {.Account = account, .ManualEntryKey = manualEntryKey, .QrCodeSetupImageUrl = "data:image/png;base64," & Convert.ToBase64String(png)}
        End Function

        Public Function ValidateTwoFactorPIN(accountSecretKey As String, twoFactorCodeFromClient As String, Optional secretIsBase32 As Boolean = False) As Boolean
            If String.IsNullOrEmpty(twoFactorCodeFromClient) Then Return False
            Dim totp As New Totp(KeyBytes(accountSecretKey, secretIsBase32))
            Dim matchedStep As Long
            Return totp.VerifyTotp(twoFactorCodeFromClient.Trim(), matchedStep, New VerificationWindow(DRIFT_STEPS, DRIFT_STEPS))
        End Function

        ''' <summary>The shared secret: the key's own text as UTF-8, or the bytes a Base32 key spells.</summary>
        Private Shared Function KeyBytes(accountSecretKey As String, secretIsBase32 As Boolean) As Byte()
            If secretIsBase32 Then Return Base32Encoding.ToBytes(accountSecretKey)
            Return Encoding.UTF8.GetBytes(accountSecretKey)
        End Function

    End Class

End Namespace
