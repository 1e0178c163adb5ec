' Stand-in for the Google.Authenticator package, which NuGet does not serve here. It implements the
' members SecurityHelper calls: time-based one-time passwords (RFC 6238: HMAC-SHA1, 30-second steps,
' 6 digits) and the setup code an authenticator app scans (otpauth link as a PNG QR code).
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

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

    Private Const StepSeconds As Integer = 30
    Private Const Digits As Integer = 6

    ''' <summary>
    ''' Builds the setup code for an account. The secret is taken as text (its UTF-8 bytes) unless
    ''' secretIsBase32 says it is already Base32.
    ''' </summary>
    Public Function GenerateSetupCode(issuer As String, accountTitleNoSpaces As String, accountSecretKey As String, secretIsBase32 As Boolean, Optional qrPixelsPerModule As Integer = 3) As SetupCode
      Dim key As Byte() = SecretBytes(accountSecretKey, secretIsBase32)
      Dim encodedKey As String = Base32Encode(key)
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
      Dim key As Byte() = SecretBytes(accountSecretKey, secretIsBase32)
      Dim counter As Long = CLng(Math.Floor((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds / StepSeconds))
      For offset As Integer = -1 To 1
        If GeneratePINAtCounter(key, counter + offset) = twoFactorCodeFromClient.Trim Then Return True
      Next
      Return False
    End Function

    ''' <summary>
    ''' The current PIN of a secret, as an authenticator app shows it.
    ''' </summary>
    Public Function GetCurrentPIN(accountSecretKey As String, Optional secretIsBase32 As Boolean = False) As String
      Dim counter As Long = CLng(Math.Floor((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds / StepSeconds))
      Return GeneratePINAtCounter(SecretBytes(accountSecretKey, secretIsBase32), counter)
    End Function

    Private Shared Function GeneratePINAtCounter(key As Byte(), counter As Long) As String
      Dim counterBytes As Byte() = BitConverter.GetBytes(counter)
      If BitConverter.IsLittleEndian Then Array.Reverse(counterBytes)
      Dim hash As Byte()
      Using hmac As New HMACSHA1(key)
        hash = hmac.ComputeHash(counterBytes)
      End Using
      Dim offset As Integer = hash(hash.Length - 1) And &HF
      Dim binary As Integer = ((hash(offset) And &H7F) << 24) Or (hash(offset + 1) << 16) Or (hash(offset + 2) << 8) Or hash(offset + 3)
      Return (binary Mod CInt(Math.Pow(10, Digits))).ToString(New String("0"c, Digits))
    End Function

    Private Shared Function SecretBytes(secret As String, secretIsBase32 As Boolean) As Byte()
      If secretIsBase32 Then Return Base32Decode(secret)
      Return Encoding.UTF8.GetBytes(secret)
    End Function

    Private Const Alphabet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567"

    Private Shared Function Base32Encode(data As Byte()) As String
      Dim result As New StringBuilder
      Dim buffer As Integer = 0, bits As Integer = 0
      For Each b As Byte In data
        buffer = (buffer << 8) Or b
        bits += 8
        While bits >= 5
          result.Append(Alphabet((buffer >> (bits - 5)) And 31))
          bits -= 5
        End While
      Next
      If bits > 0 Then result.Append(Alphabet((buffer << (5 - bits)) And 31))
      While result.Length Mod 8 <> 0
        result.Append("="c)
      End While
      Return result.ToString
    End Function

    Private Shared Function Base32Decode(text As String) As Byte()
      Dim bytes As New List(Of Byte)
      Dim buffer As Integer = 0, bits As Integer = 0
      For Each c As Char In text.TrimEnd("="c).ToUpperInvariant.Replace(" ", "")
        Dim value As Integer = Alphabet.IndexOf(c)
        If value < 0 Then Throw New ArgumentException($"'{c}' is not a Base32 character")
        buffer = (buffer << 5) Or value
        bits += 5
        If bits >= 8 Then
          bytes.Add(CByte((buffer >> (bits - 8)) And &HFF))
          bits -= 8
        End If
      Next
      Return bytes.ToArray
    End Function

  End Class

End Namespace
