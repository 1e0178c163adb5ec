' Stand-in for the Google.Authenticator package, which NuGet does not serve here. It implements the
' members SecurityHelper calls: time-based one-time passwords (RFC 6238, by the Otp.NET package: 30-second
' steps, 6 digits) and the setup code an authenticator app scans (otpauth link as a PNG QR code).
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports OtpNet

Namespace Google.Authenticator

  ''' <summary>
  ''' What an authenticator app needs to add an account: the key to type in and the QR image.
  ''' </summary>
  Public Class SetupCode
    Public Property Account As String
    Public Property ManualEntryKey As String
    ''' <summary>
    ''' The QR code as a data URL: "data:image/png;base64,...".
    ''' </summary>
    Public Property QrCodeSetupImageUrl As String
  End Class

  Public Class TwoFactorAuthenticator

    ''' <summary>
    ''' Builds the setup code for an account. The secret is taken as text (its UTF-8 bytes) unless
    ''' secretIsBase32 says it is already Base32.
    ''' </summary>
    Public Function GenerateSetupCode(issuer As String, accountTitleNoSpaces As String, accountSecretKey As String, secretIsBase32 As Boolean, Optional qrPixelsPerModule As Integer = 3) As SetupCode
      Dim key As Byte() = SecretBytes(accountSecretKey, secretIsBase32)
      Dim encodedKey As String = Base32Encoding.ToString(key)
      Dim account As String = Uri.EscapeDataString(accountTitleNoSpaces.Replace(" ", ""))
      Dim issuerText As String = Uri.EscapeDataString(issuer)
      Dim link As String = $"otpauth://totp/{issuerText}:{account}?secret={encodedKey.TrimEnd("="c)}&issuer={issuerText}"

      Dim writer As New ZXing.BarcodeWriter With {
        .Format = ZXing.BarcodeFormat.QR_CODE,
        .Options = New ZXing.Common.EncodingOptions With {.Margin = 1}
      }
      Dim matrix = writer.Encode(link)
      writer.Options.Width = matrix.Width * Math.Max(1, qrPixelsPerModule)
      writer.Options.Height = matrix.Height * Math.Max(1, qrPixelsPerModule)
      Using image As Drawing.Bitmap = writer.Write(link), stream As New MemoryStream
        image.Save(stream, ImageFormat.Png)
        Return New SetupCode With {
          .Account = accountTitleNoSpaces,
          .ManualEntryKey = encodedKey.TrimEnd("="c),
          .QrCodeSetupImageUrl = "data:image/png;base64," & Convert.ToBase64String(stream.ToArray)
        }
      End Using
    End Function

    ''' <summary>
    ''' True when the PIN is the code of the current 30-second step or of the step before or after
    ''' it (clocks a little apart still agree).
    ''' </summary>
    Public Function ValidateTwoFactorPIN(accountSecretKey As String, twoFactorCodeFromClient As String, secretIsBase32 As Boolean) As Boolean
      If String.IsNullOrWhiteSpace(twoFactorCodeFromClient) Then Return False
      Dim matchedStep As Long
      Return New Totp(SecretBytes(accountSecretKey, secretIsBase32)).VerifyTotp(twoFactorCodeFromClient.Trim, matchedStep, New VerificationWindow(1, 1))
    End Function

    Private Shared Function SecretBytes(secret As String, secretIsBase32 As Boolean) As Byte()
      If secretIsBase32 Then Return Base32Encoding.ToBytes(secret)
      Return Encoding.UTF8.GetBytes(secret)
    End Function

  End Class

End Namespace
