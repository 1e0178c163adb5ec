' Shared WinForms helpers that report a failed procedure result, run a local job under an
' hourglass cursor, and show open, save and folder dialogs that return a path or Nothing. The
' ViewItem overloads form a chain. The file-ref version looks up the record, downloads the blob,
' marks the copy read-only and passes the local path to ViewItem(String). That overload routes to
' ViewUrl, ViewFolder or ViewFile by the URL scheme prefix or the file attributes. Each viewer
' hands the target to explorer.exe, and it logs errors and shows them to the user instead of
' rethrowing.
Imports GALROREN.Main.Screens
Imports RalnoRo.WinForms.SharedCode
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Main
Public Module MainFormHelpers

  ''' <summary>
  ''' Shows the user error message only on failure, and returns Success so callers can gate further
  ''' work on a single call.
  ''' </summary>
  Public Function HandleProcResult(procResult As Common.DAL.Framework.ProcResult) As Boolean
    If Not procResult.Success Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    Return procResult.Success
  End Function

  ''' <summary>
  ''' Runs the job definition as the current user and shows any job error text; it returns True only
  ''' when the result status is Success.
  ''' </summary>
  Public Function ExecuteLocalJob(jobDefID As Integer, Optional parameterText As String = Nothing) As Boolean
    Dim oJobResult As Common.Jobs.Models.JobExecutionResult

    'start pump
    Try
      RalnoRo.WinForms.Helpers.MousePointerHelper.ShowUIHourGlass()

      'let's start the job
      oJobResult = GALROREN.Common.Jobs.JobManager.Execute(Nothing, jobDefID, Nothing, Nothing, Nothing, Nothing, Nothing, parameterText, RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserID)

      'audit and handle result
      If Not String.IsNullOrWhiteSpace(oJobResult.JobErrorMessage) Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"The job could not be completed:{vbCrLf}{vbCrLf}{oJobResult.JobErrorMessage}", False)
    Finally
      ' The Finally restores the cursor even when Execute throws; the exception still propagates,
      ' and the status check below is then skipped.
      RalnoRo.WinForms.Helpers.MousePointerHelper.HideUIHourGlass()
    End Try
    'return success
    Return oJobResult.Result = Common.DAL.Constants.Enums.EventStatus.Success
  End Function

  ''' <summary>
  ''' Errors while building or showing the dialog return Nothing after a message, while a normal
  ''' close returns FileName.
  ''' </summary>
  Public Function ShowOpenFileDialog(title As String, Optional rootFolder As String = Nothing, Optional extensionList As String = Nothing, Optional defaultFileExtension As String = Nothing) As String
    Try
      Dim oDialog As New OpenFileDialog With {.Title = title}
      'folder
      If rootFolder IsNot Nothing Then
        oDialog.InitialDirectory = rootFolder
      End If
      'extensions
      If extensionList IsNot Nothing Then
        oDialog.Filter = extensionList
      End If
      'default extension
      If defaultFileExtension IsNot Nothing Then
        oDialog.DefaultExt = defaultFileExtension
      End If
      ' The dialog result is ignored, so a cancelled dialog returns the empty FileName rather than
      ' Nothing; callers must test for an empty string.
      oDialog.ShowDialog()
      Return oDialog.FileName
    Catch ex As Exception
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while opening the dialog box:{vbCrLf}{vbCrLf}{ex.Message}", False)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Unlike the open dialog, this one returns Nothing on cancel, and fileName pre-fills the name
  ''' box.
  ''' </summary>
  Public Function ShowSaveFileDialog(title As String, Optional rootFolder As String = Nothing, Optional extensionList As String = Nothing, Optional defaultFileExtension As String = Nothing, Optional fileName As String = Nothing) As String
    Try
      Dim oDialog As New SaveFileDialog With {.Title = title, .FileName = fileName}
      'folder
      If rootFolder IsNot Nothing Then
        oDialog.InitialDirectory = rootFolder
      End If
      'extensions
      If extensionList IsNot Nothing Then
        oDialog.Filter = extensionList
      End If
      'default extension
      If defaultFileExtension IsNot Nothing Then
        oDialog.DefaultExt = defaultFileExtension
      End If
      If oDialog.ShowDialog() <> DialogResult.OK Then Return Nothing
      'check for a slash, which indicates a folder has been picked
      If Not oDialog.FileName.Contains("\") Then Return Nothing
      Return oDialog.FileName
    Catch ex As Exception
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while opening the dialog box:{vbCrLf}{vbCrLf}{ex.Message}", False)
      Return Nothing
    End Try
  End Function

  Public Function ShowFolderBrowserDialog(description As String, Optional startLocation As String = Nothing) As String
    Try
      Dim oDialog As New FolderBrowserDialog With {.Description = description}
      ' A start location that is not an existing folder is treated as a file path and its parent
      ' is used, e.g. C:\Data\report.csv starts in C:\Data; bad paths are swallowed so the dialog
      ' still opens.
      If startLocation IsNot Nothing Then
        Try
          If IO.Directory.Exists(startLocation) Then
            oDialog.SelectedPath = startLocation
          Else
            oDialog.SelectedPath = IO.Path.GetDirectoryName(startLocation)
          End If
        Catch
        End Try
      End If
      ' Both Cancel and an empty selection return Nothing, so callers only need a Nothing check.
      If oDialog.ShowDialog() = DialogResult.Cancel Then Return Nothing

      If oDialog.SelectedPath <> "" Then
        Return oDialog.SelectedPath
      Else
        Return Nothing
      End If
    Catch ex As Exception
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while creating folder browse dialog box:{vbCrLf}{vbCrLf}{ex.Message}", False)
      Return Nothing
    End Try
  End Function

  Public Sub ViewItem(fileRefID As Integer?)
    If fileRefID.HasValue Then
      Dim oResult = Common.Helpers.APSV.DataLayer.FileRef.Get(fileRefID, Nothing)
      ' Continues only when the lookup succeeds with exactly one row; a failed or missing record
      ' does nothing and shows no message.
      If oResult.Success AndAlso GeneralHelpers.IsSingleRow(oResult.Data) Then
        ' The stored storage name, file name and extension from that single row identify the blob
        ' to download.
        Dim downloadResults = New Common.Helpers.BlobStorageHelper(5, Nothing).DownloadFile(oResult.Data.Rows(0).Field(Of String)(Common.DAL.Silos.FileRef.Fields.FILESTORAGENAME), oResult.Data.Rows(0).Field(Of String)(Common.DAL.Silos.FileRef.Fields.FILENAME), oResult.Data.Rows(0).Field(Of String)(Common.DAL.Silos.FileRef.Fields.FILEEXTENSION), Nothing, Nothing)
        ' A critical download error is shown to the user, and nothing is opened.
        If downloadResults.IsCriticalError Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(downloadResults.CriticalErrorMessage, False)
          Exit Sub
        End If

        ' Information carries the local path of the downloaded copy, which is then opened through
        ' the string overload.
        Dim filename As String = downloadResults.Information

        'set file to read-only so it can't be altered
        Dim oFileInfo As New IO.FileInfo(filename)
        oFileInfo.IsReadOnly = True

        ViewItem(filename)
      End If
    End If
  End Sub

  Public Sub ViewItem(destination As String)
    If String.IsNullOrEmpty(destination) Then
      Return
    End If
    If destination.ToUpper().StartsWith("HTTP://") OrElse destination.ToUpper().StartsWith("HTTPS://") OrElse destination.ToUpper().StartsWith("FTP://") Then
      ViewUrl(destination)
      Exit Sub
    End If
    'check file first to avoid getting an error message if it does not exist
    Try
      ' GetAttributes throws for a missing or malformed path, and the Catch turns that into one
      ' "not a valid file path" message.
      If IO.File.GetAttributes(destination).HasFlag(IO.FileAttributes.Directory) Then
        ViewFolder(destination)
      Else
        ViewFile(destination)
      End If
    Catch
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"{destination} is not a valid file path", False)
    End Try
  End Sub

  Public Sub ViewUrl(url As String)
    Try
      ' In VB a Nothing string equals "", so a null URL also exits silently here.
      If url = "" Then
        Exit Sub
      End If

      ' Validate the URL
      Dim parsedUri As Uri = Nothing
      ' Only absolute URIs pass; a scheme-less address such as a bare host name is rejected with a
      ' message.
      If Not Uri.TryCreate(url, UriKind.Absolute, parsedUri) Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'{url}' is not a valid URL", False)
        Exit Sub
      End If

      ' Use Process.Start with UseShellExecute = true; the desktop's opener takes the URL (Mono's
      ' shell-execute runs only programs)
      Dim psi As New ProcessStartInfo("explorer.exe", Chr(34) & url & Chr(34)) With {
              .UseShellExecute = True
          }
      Using p As New Process With {
              .StartInfo = psi
          }
      ' The Using block disposes only the Process object after launch; the opened program keeps
      ' running.
      p.Start()
      End Using
    Catch ex As Exception
      ' Failures are logged with the URL as context, then shown to the user rather than thrown to
      ' the caller.
      Dim msg As String = $"{"An error occurred while"} opening the URL '{url}'"
      GeneralHelpers.LogError("View Url Error", 11, msg, Nothing, Nothing, ex, Nothing, Nothing, Nothing, url, Nothing, Nothing, Nothing, Nothing)
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg, False)
    End Try
  End Sub

  Public Sub ViewFile(filePath As String)
    Try
      ' Checking existence first gives a clear message instead of an explorer error for a missing
      ' file.
      If Not IO.File.Exists(filePath) Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'{filePath}' is not a valid file path", False)
        Exit Sub
      End If

      Dim psi As New ProcessStartInfo("explorer.exe", Chr(34) & filePath & Chr(34)) With {
              .UseShellExecute = True
          }
      Using p As New Process With {
              .StartInfo = psi
          }
      p.Start()
      End Using
    Catch ex As Exception
      Dim msg As String = $"{"An error occurred while"} opening the file '{filePath}'"
      GeneralHelpers.LogError("View File Error", 11, msg, Nothing, Nothing, ex, Nothing, Nothing, Nothing, filePath, Nothing, Nothing, Nothing, Nothing)
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg, False)
    End Try
  End Sub

  Public Sub ViewFolder(folder As String)
    Try
      If Not IO.Directory.Exists(folder) Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'{folder}' is not a valid folder path", False)
        Exit Sub
      End If

      ' A trailing backslash is doubled, so it does not escape the closing quote (Template Files' Downloads\).
      Dim psi As New ProcessStartInfo("explorer.exe", Chr(34) & folder & If(folder.EndsWith("\"), "\", "") & Chr(34)) With {
              .UseShellExecute = True
          }
      Using p As New Process With {
              .StartInfo = psi
          }
      p.Start()
      End Using
    Catch ex As Exception
      Dim msg As String = $"{"An error occurred while"} opening the folder '{folder}'"
      ' Same pattern as the other viewers: log with the folder path, then show the message.
      GeneralHelpers.LogError("View Folder Error", 11, msg, Nothing, Nothing, ex, Nothing, Nothing, Nothing, folder, Nothing, Nothing, Nothing, Nothing)
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg, False)
    End Try
  End Sub

End Module
End Namespace
