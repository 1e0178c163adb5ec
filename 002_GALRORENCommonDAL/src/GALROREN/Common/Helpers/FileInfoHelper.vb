' Computes a file's MD5 checksum and byte size and hands them back in a result object derived from
' JobHelperResult, or hands back an error in that same object. GetFileInformation checks that the
' file exists and reads its length, then calls CalcChecksum and passes any critical error from it
' straight back. Failures, including caught exceptions, come back as results rather than being
' thrown, so callers check the result's error state before reading Checksum or the size fields.
Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Helpers
Public Class FileInfoHelper
    ''' <summary>
    ''' Retrieves the checksum and file size of the file at the specified path.
    ''' </summary>
    Public Shared Function GetFileInformation(filePath As String, Optional isRetry As Boolean = False) As FileInfoHelperResult
        Try
            If Not File.Exists(filePath) Then
                Return New FileInfoHelperResult(criticalErrorMessage:="File does not exist")
            End If
            Dim fileSize As Long? = New FileInfo(filePath).Length
            ' Size in mebibytes as a Decimal, dividing by 1024 twice; for example 3,145,728 bytes
            ' gives 3 and 1,572,864 gives 1.5.
            Dim fileSizeMB As Decimal? = If(fileSize.HasValue, ((Convert.ToDecimal(fileSize) / 1024) / 1024), Nothing)
            If Not fileSize.HasValue AndAlso Not isRetry Then
                'It is possible that the file generation has not been completed yet. Wait 2 seconds and try again...
                System.Threading.Thread.Sleep(2000)
                Return GetFileInformation(filePath, True)
            End If
            Dim calcChecksumResult = CalcChecksum(filePath)
            If calcChecksumResult.IsCriticalError Then
                ' The checksum error result is returned as it is, so it carries no FileSize or
                ' FileSizeMB.
                Return calcChecksumResult
            End If
            Dim checksum As String = calcChecksumResult.Checksum
            If Not fileSize.HasValue Then
                Return New FileInfoHelperResult(criticalErrorMessage:="File size could not be retrieved")
            End If
            If checksum Is Nothing Then
                Return New FileInfoHelperResult(criticalErrorMessage:="Checksum could not be retrieved")
            End If
            Return New FileInfoHelperResult(checksum, fileSize, fileSizeMB)
        Catch ex As Exception
            ' Any exception is wrapped with a prefix naming the path instead of being thrown to
            ' the caller.
            Return New FileInfoHelperResult(ex, $"An error occurred while getting file information for '{filePath}'")
        End Try
    End Function

    ''' <summary>
    ''' The MD5 hash of the file's bytes as lower-case hex, the form CalcMD5 gives.
    ''' </summary>
    Public Shared Function CalcChecksum(filePath As String) As FileInfoHelperResult
        If Not File.Exists(filePath) Then
            Return New FileInfoHelperResult(criticalErrorMessage:="File does not exist")
        End If
        'get file object
        Dim MD5CSP As New System.Security.Cryptography.MD5CryptoServiceProvider
        Try
            ' ReadWrite sharing lets the hash be read while another process still has the file
            ' open for writing.
            Using FS As New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                'calculate hash code for file
                Dim FileHashBytes As Byte() = MD5CSP.ComputeHash(FS)
                ' BitConverter gives dash-separated pairs like "AB-CD-…", which become "abcd…";
                ' MD5's 16 bytes give 32 hex characters.
                Return New FileInfoHelperResult(checksum:=BitConverter.ToString(FileHashBytes).Replace("-", "").ToLowerInvariant)
            End Using
        Catch IOEx As IO.IOException
            ' An IOException goes through the message-based constructor, so only its message
            ' reaches the result, not the exception itself.
            Return New FileInfoHelperResult(IOEx.Message, Nothing, False, Nothing, $"An error occurred while getting a checksum for file '{filePath}'")
        Catch ex As Exception
            Return New FileInfoHelperResult(ex, $"An error occurred while getting a checksum for file '{filePath}'")
        End Try
    End Function

End Class

Public Class FileInfoHelperResult
    Inherits JobHelperResult

    ''' <summary>
    ''' Success constructor; the size arguments are optional, so a result built by CalcChecksum with
    ''' only a checksum leaves both size fields Nothing.
    ''' </summary>
    Sub New(checksum As String, Optional fileSize As Long? = Nothing, Optional fileSizeMB As Decimal? = Nothing)
        MyBase.New
        Me.Checksum = checksum
        Me.FileSize = fileSize
        Me.FileSizeMB = fileSizeMB
    End Sub


    ''' <summary>
    ''' Passes error and information fields unchanged to JobHelperResult; with no arguments it
    ''' builds a result with none of them set.
    ''' </summary>
    Sub New(Optional ByVal criticalErrorMessage As String = Nothing,
                 Optional ByVal information As String = Nothing,
                 Optional ByVal returnResult As Boolean = False,
                 Optional ByVal returnValue As Integer? = Nothing,
                 Optional ByVal customErrorPrefix As String = Nothing)
        MyBase.New(criticalErrorMessage, information, returnResult, returnValue, customErrorPrefix)
    End Sub

    ''' <summary>
    ''' Wraps a caught exception together with a prefix that describes the operation that failed.
    ''' </summary>
    Sub New(ex As Exception, customErrorPrefix As String, Optional ByVal information As String = Nothing)
        MyBase.New(ex, customErrorPrefix, information)
    End Sub

    Public Property Checksum As String
    Public Property FileSize As Long?
    Public Property FileSizeMB As Decimal?
End Class
End Namespace
