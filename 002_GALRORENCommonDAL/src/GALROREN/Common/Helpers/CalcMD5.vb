Imports System.IO
Imports System.Security.Cryptography

Namespace Global.GALROREN.Common.Helpers

  ''' <summary>
  ''' MD5 checksums of files, as lower-case hex, to compare a local file with its stored copy.
  ''' </summary>
  Public NotInheritable Class CalcMD5

    Public Shared Function CalcChecksum(filePath As String) As String
      Using md5 As MD5 = MD5.Create(), stream As FileStream = File.OpenRead(filePath)
        Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "").ToLowerInvariant
      End Using
    End Function

  End Class

End Namespace
