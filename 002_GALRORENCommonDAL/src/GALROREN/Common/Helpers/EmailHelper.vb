Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces

Namespace Global.GALROREN.Common.Helpers

  ''' <summary>
  ''' Builds one e-mail (subject, HTML body, recipients, attachments) and sends it through the SMTP
  ''' server of a RemoteServer row (MainEmail, 1, unless another is given): SERVERNAME, PORT,
  ''' USERNAME, LOGINPASSWORD, ISSECURE, and USERNAME (else ADMINNAME) / DISPLAYNAME as the sender.
  ''' </summary>
  Public Class EmailHelper

    ''' <summary>
    ''' Set once by the constructor. It picks the RemoteServer row that supplies the SMTP settings
    ''' and sender, plus an optional reply-to address that is added to every sent message.
    ''' </summary>
    Private ReadOnly _remoteServerID As Integer
    Private ReadOnly _replyToAddress As String
    ''' <summary>
    ''' Recipients accumulate across AddRecipient calls and no member of this class clears them, so
    ''' a second Send goes to the same list again.
    ''' </summary>
    Private ReadOnly _to As New List(Of MailAddress)
    Private ReadOnly _cc As New List(Of MailAddress)
    Private ReadOnly _bcc As New List(Of MailAddress)
    ''' <summary>
    ''' Attachments are kept as bytes rather than streams, so each send attempt can build fresh
    ''' Attachment streams from them.
    ''' </summary>
    Private ReadOnly _attachments As New List(Of EmailAttachment)

    Public Sub New(Optional remoteServerID As Integer = DAL.Constants.Enums.RemoteServer.MainEmail, Optional replyToAddress As String = Nothing)
      _remoteServerID = remoteServerID
      _replyToAddress = replyToAddress
    End Sub

    Public Property Subject As String
    Public Property Body As String

    Public Sub AddRecipient(emailAddress As String, Optional displayName As String = Nothing, Optional isCC As Boolean = False, Optional isBCC As Boolean = False)
      If String.IsNullOrWhiteSpace(emailAddress) Then Return
      For Each address As String In emailAddress.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
        ' MailAddress throws on a malformed address, and the addresses before it in the same
        ' string stay added.
        Dim mail As New MailAddress(address.Trim, displayName)
        If isBCC Then
          _bcc.Add(mail)
        ElseIf isCC Then
          _cc.Add(mail)
        Else
          _to.Add(mail)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Adds one recipient per row of a recipient list, reading the address, name and CC / BCC
    ''' flags from the named columns.
    ''' </summary>
    Public Function AddRecipientData(cacheItem As DAL.Framework.CacheItem, emailAddressField As String, Optional displayNameField As String = Nothing,
                                     Optional isCCField As String = Nothing, Optional isBCCField As String = Nothing,
                                     Optional isActiveField As String = Nothing) As JobHelperResult
      ' A missing or failed recipient list is reported as an error result, using the list's own
      ' error message when it has one.
      If cacheItem Is Nothing OrElse Not cacheItem.Success Then Return New JobHelperResult(If(cacheItem?.ExtendedErrorMessage, "There is no recipient list"))
      Try
        For Each row As DataRow In cacheItem.Data.Rows
          ' When an active column is given, a row whose value is False or null is skipped; without
          ' one, every row is used.
          If isActiveField IsNot Nothing AndAlso Not row.Field(Of Boolean?)(isActiveField).GetValueOrDefault Then Continue For
          ' If one row throws, the rows before it stay added and the catch below returns the
          ' failure.
          AddRecipient(row.Field(Of String)(emailAddressField),
                       If(displayNameField Is Nothing, Nothing, row.Field(Of String)(displayNameField)),
                       isCCField IsNot Nothing AndAlso row.Field(Of Boolean?)(isCCField).GetValueOrDefault,
                       isBCCField IsNot Nothing AndAlso row.Field(Of Boolean?)(isBCCField).GetValueOrDefault)
        Next
        Return New JobHelperResult()
      Catch ex As Exception
        Return New JobHelperResult(ex, "Adding the recipients")
      End Try
    End Function

    Public Sub AddAttachment(fileName As String, content As Byte())
      _attachments.Add(New EmailAttachment With {.FileName = fileName, .Content = content})
    End Sub

    ''' <summary>
    ''' Attaches a file from disk, or the stored file of a FileRef (read from blob storage).
    ''' </summary>
    Public Function AddAttachment(Optional filePath As String = Nothing, Optional fileRefID As Integer? = Nothing) As JobHelperResult
      Try
        ' A FileRef ID takes precedence over filePath; its stored blob is read into memory from
        ' the default blob storage row.
        If fileRefID.HasValue Then
          Dim fileRef = APSV.DataLayer.FileRef.Get(fileRefID)
          If Not fileRef.Success Then Return New JobHelperResult(fileRef)
          If Not fileRef.IsSingleRow Then Return New JobHelperResult(fileRef, isSingleRowDataError:=True)
          Dim row As DataRow = fileRef.Data.Rows(0)
          Dim download = New BlobStorageHelper().DownloadMemoryStream(row.Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME))
          If download.Item1.IsCriticalError Then Return download.Item1
          ' The attachment name is FILENAME plus FILEEXTENSION, with a dot added when missing, so
          ' "Invoice" and "pdf" give "Invoice.pdf".
          Dim extension As String = If(row.Field(Of String)(DAL.Silos.FileRef.Fields.FILEEXTENSION), "")
          If extension <> "" AndAlso Not extension.StartsWith(".") Then extension = "." & extension
          AddAttachment(row.Field(Of String)(DAL.Silos.FileRef.Fields.FILENAME) & extension, download.Item2.ToArray)
        Else
          ' With neither argument given, reading the Nothing path throws and the catch reports a
          ' failed attachment.
          AddAttachment(Path.GetFileName(filePath), File.ReadAllBytes(filePath))
        End If
        Return New JobHelperResult()
      Catch ex As Exception
        Return New JobHelperResult(ex, "Attaching a file")
      End Try
    End Function

    ''' <summary>
    ''' Renders the report as PDF and attaches it.
    ''' </summary>
    Public Function AttachPDFReport(report As IReport) As JobHelperResult
      Try
        ' The report is rendered here, at attach time, not when the mail is sent.
        Dim attachment As New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.PDF)
        AddAttachment(attachment.FileName, attachment.ByteData)
        Return New JobHelperResult()
      Catch ex As Exception
        Return New JobHelperResult(ex, "Attaching the PDF report")
      End Try
    End Function

    ''' <summary>
    ''' Sends the mail. A failed send is tried again up to retryCount more times.
    ''' </summary>
    Public Function Send(Optional isHtml As Boolean = True, Optional fromAddress As String = Nothing, Optional retryCount As Integer = 0) As EmailHelperResult

      ' Checked first, so no server lookup happens for a mail with no recipients.
      If _to.Count + _cc.Count + _bcc.Count = 0 Then Return New EmailHelperResult("The e-mail has no recipients")

      ' The server row is read once and reused by every attempt; a failed lookup returns without
      ' trying to send.
      Dim server = APSV.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
      If Not server.Success Then Return New EmailHelperResult(server)
      If Not server.IsSingleRow Then Return New EmailHelperResult(server, isSingleRowDataError:=True)
      Dim row As DataRow = server.Data.Rows(0)

      Dim lastError As Exception = Nothing
      ' A retryCount of 2 gives attempts 0, 1 and 2, three sends in all; a negative count still
      ' gives one attempt.
      For attempt As Integer = 0 To Math.Max(0, retryCount)
        Try
          APSV.ShowEmailHourGlass?.Invoke()
          Using message As New MailMessage
            ' The sender is the fromAddress argument, else the row's USERNAME, else its ADMINNAME;
            ' DISPLAYNAME is the shown name.
            Dim sender As String = If(fromAddress, If(row.Field(Of String)(DAL.Silos.RemoteServer.Fields.USERNAME), row.Field(Of String)(DAL.Silos.RemoteServer.Fields.ADMINNAME)))
            message.From = New MailAddress(sender, row.Field(Of String)(DAL.Silos.RemoteServer.Fields.DISPLAYNAME))
            If _replyToAddress IsNot Nothing Then message.ReplyToList.Add(_replyToAddress)
            _to.ForEach(Sub(a) message.To.Add(a))
            _cc.ForEach(Sub(a) message.CC.Add(a))
            _bcc.ForEach(Sub(a) message.Bcc.Add(a))
            message.Subject = Subject
            ' The row's e-mail signature is appended only to HTML bodies.
            message.Body = Body & If(isHtml, row.Field(Of String)(DAL.Silos.RemoteServer.Fields.EMAILSIGNATURE), "")
            message.IsBodyHtml = isHtml
            ' SMTP lines end at 998 characters: a UTF-8 body goes quoted-printable, which wraps a long HTML body.
            message.BodyEncoding = Text.Encoding.UTF8
            For Each attachment In _attachments
              ' A new stream is made per attempt, because disposing the MailMessage at the end of
              ' its Using also disposes its attachments.
              message.Attachments.Add(New Attachment(New MemoryStream(attachment.Content), attachment.FileName))
            Next
            ' A null PORT falls back to 25 and a null ISSECURE means no SSL. Credentials are sent
            ' only when USERNAME is not empty.
            Using client As New SmtpClient(row.Field(Of String)(DAL.Silos.RemoteServer.Fields.SERVERNAME), If(row.Field(Of Integer?)(DAL.Silos.RemoteServer.Fields.PORT), 25))
              client.EnableSsl = row.Field(Of Boolean?)(DAL.Silos.RemoteServer.Fields.ISSECURE).GetValueOrDefault
              Dim userName As String = row.Field(Of String)(DAL.Silos.RemoteServer.Fields.USERNAME)
              If Not String.IsNullOrEmpty(userName) Then client.Credentials = New NetworkCredential(userName, row.Field(Of String)(DAL.Silos.RemoteServer.Fields.LOGINPASSWORD))
              client.Send(message)
            End Using
          End Using
          ' Success returns at once, but the Finally below still runs, so the hourglass is hidden
          ' on every path.
          Return New EmailHelperResult()
        Catch ex As Exception
          ' Only the last failure is kept; after the final attempt its message becomes the
          ' result's error text.
          lastError = ex
        Finally
          APSV.HideEmailHourGlass?.Invoke()
        End Try
      Next

      Return New EmailHelperResult(lastError.Message)

    End Function

  End Class

End Namespace
