' Loads one template file record into the editor's controls, saves it back and deletes it through
' the data layer. RefreshControls drives loading: on first use it clears the fields and takes the
' ID from the spawn parameters, LoadScreenData puts the fetched row in the shared SCREENDATA
' cache, and the columns are then copied into the Fields controls. Main_Save and Delete act on the
' ID held in Fields. IsDirty is reset after each refresh and each successful save.
Imports RalnoRo.WinForms
Imports GALROREN.Common.Helpers

Namespace TemplateFile.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean = False
    Public Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property

    Public Sub New(configuration As Configuration)

        _cfg = configuration
        IsDirty = False

    End Sub

    ''' <summary>
    ''' Without an ID the cache is cleared, so RefreshControls skips every column read. An ID whose
    ''' load fails, or whose result is not a single row, throws ScreenDataException with a different
    ''' second argument and leaves the cached item untouched.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .TemplateFileID.HasValue Then
                Dim result As Common.DAL.Framework.CacheItem = APSV.DataLayer.TemplateFile.Get(.TemplateFileID)
                If Not result.Success Then
                    Throw New Common.Structures.ScreenDataException(result, False, False)
                ElseIf Not result.IsSingleRow Then
                    Throw New Common.Structures.ScreenDataException(result, True, False)
                Else
                    SCREENDATA.CacheItem = result
                End If
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed while controls are filled, and each exit path below turns
            ' them back on, including the rethrow when loading fails.
            Settings.WFSV.IsSuppressEvents = True

            If _cfg.IsInitialised = False Then
                .FileRefID = Nothing
                .TemplateFileID = Nothing
                .FileNameTextBox.Value = Nothing
                .TemplateDescTextBox.Value = Nothing
                .TemplateNameTextBox.Value = Nothing
                ' A Nothing spawn ID leaves the cleared controls empty, because the column reads
                ' below are then skipped.
                .TemplateFileID = _cfg.SpawnParameters.TemplateFileID
            End If

            Try
                LoadScreenData()
            Catch
                Settings.WFSV.IsSuppressEvents = False
                Throw
            End Try

            If _cfg.IsAbortAndClose Then
                Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'SET CONTROLS FROM RECORDSET.

            If .TemplateFileID IsNot Nothing Then .FileRefID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TemplateFile.Fields.FILEREFID, True)
            ' Each column is copied only when an ID is set; otherwise SCREENDATA.CacheItem is
            ' Nothing and the control keeps its current value.
            If .TemplateFileID IsNot Nothing Then .FileNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TemplateFile.Fields.FILENAME, True)
            If .TemplateFileID IsNot Nothing Then .TemplateDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TemplateFile.Fields.TEMPLATEDESC, True)
            If .TemplateFileID IsNot Nothing Then .TemplateNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TemplateFile.Fields.TEMPLATENAME, True)

            Settings.WFSV.IsSuppressEvents = False

            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim lInvalidValuesToAdd As New List(Of String)

            If lInvalidValuesToAdd.Count > 0 Then Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, lInvalidValuesToAdd), False)

            Return (lInvalidValuesToAdd.Count = 0)

        End With

    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim result As Common.DAL.Framework.ProcResult = APSV.DataLayer.TemplateFile.Save(.FileRefID, .TemplateDescTextBox.Value, .TemplateFileID, .TemplateNameTextBox.Value)

            If result.Success Then
                ' The returned value becomes the current ID, so later saves and Delete act on that
                ' record.
                .TemplateFileID = result.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged; the user message is shown for every
                ' failure.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\TemplateFile\TemplateFile.Editor\DataBinder.vb", "Main_Save")
                Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success

        End With

    End Function

    Public Function Delete() As Boolean

        ' Uses whatever ID Fields holds at the moment, including one just set by Main_Save.
        Dim result As Common.DAL.Framework.ProcResult = APSV.DataLayer.TemplateFile.Delete(_cfg.Fields.TemplateFileID)

        If result.Success Then
            Return True
        Else
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\TemplateFile\TemplateFile.Editor\DataBinder.vb", "Delete")
            Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If

    End Function

End Class

End Namespace
