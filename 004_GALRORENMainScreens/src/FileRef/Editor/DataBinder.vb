' Loads a FileRef editor's Fields either from the cached record or from the caller's spawn
' parameters, and writes them back through the data layer. RefreshControls turns event suppression
' on, clears every field on a first load, then fills each value from SCREENDATA.CacheItem when
' FileRefID is set or from SpawnParameters for a new record. Main_PreSave gates saving on an empty
' error list, and Main_Save sends the fields to FileRef.Save, keeps the returned ID and copies the
' row-version flag onto the configuration. IsDirty is cleared after a refresh and after a
' successful save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace FileRef.Editor
   Public Class DataBinder

      ''' <summary>
      ''' Shared with Fields; supplies the fields, the initialisation and abort flags and the spawn
      ''' parameters.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

      ''' <summary>
      ''' Cleared by the constructor, at the end of RefreshControls and after a successful save;
      ''' nothing in this class sets it to True.
      ''' </summary>
      Public Property IsDirty As Boolean = False


      Public Sub New(configuration As Configuration)
         _cfg = configuration
         IsDirty = False

      End Sub

      Private Sub LoadScreenData()
      End Sub

      Sub RefreshControls()
         With _cfg.Fields

            ' Stops the assignments below from raising change events; every exit path must set
            ' this back to False, including the abort exit.
            WFSV.IsSuppressEvents = True


            ' On a first load every value is wiped so nothing from an earlier record survives into
            ' this one.
            If Not _cfg.IsInitialised Then

               .[ClientID] = Nothing
               .[FileChecksum] = Nothing
               .[FileRefID] = Nothing
               .[FileSizeMB] = Nothing
               .[FileSubTypeID] = Nothing
               .[SourceFilePath] = Nothing
               .FileExtensionTextBox.Value = Nothing
               .FileNameTextBox.Value = Nothing
               .FileSizeTextTextBox.Value = Nothing
            End If

            LoadScreenData()
            ' An abort leaves early with events re-enabled but IsDirty untouched.
            If _cfg.IsAbortAndClose Then
               WFSV.IsSuppressEvents = False
               Exit Sub
            End If


            ' A set FileRefID means an existing record, so values come from the cached row.
            If .FileRefID IsNot Nothing Then
               .[ClientID] = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.FileRef.Fields.CLIENTID, True)
            End If

            ' Spawn values apply only to a new record before initialisation; for example, ClientID
            ' 7 in the spawn parameters, no FileRefID and not initialised gives ClientID 7, while
            ' a later refresh of that record keeps whatever it holds.
            If .FileRefID Is Nothing AndAlso _cfg.IsInitialised = False Then
               .[ClientID] = _cfg.SpawnParameters.ClientID
            End If

            If .FileRefID IsNot Nothing Then
               .[FileChecksum] = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILECHECKSUM, True)
            End If

            If .FileRefID IsNot Nothing Then
               .[FileSizeMB] = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILESIZEMB, True)
            End If

            If .FileRefID IsNot Nothing Then
               .[FileSubTypeID] = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILESUBTYPEID, True)
            End If

            If .FileRefID Is Nothing AndAlso _cfg.IsInitialised = False Then
               .[FileSubTypeID] = _cfg.SpawnParameters.FileSubTypeID
            End If

            ' SourceFilePath has no cache branch, so it is only ever filled from the spawn
            ' parameters.
            If .FileRefID Is Nothing AndAlso _cfg.IsInitialised = False Then
               .[SourceFilePath] = _cfg.SpawnParameters.SourceFilePath
            End If

            If .FileRefID IsNot Nothing Then
               .FileExtensionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILEEXTENSION, True)
            End If

            If .FileRefID IsNot Nothing Then
               .FileNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILENAME, True)
            End If

            If .FileRefID Is Nothing AndAlso _cfg.IsInitialised = False Then
               .FileNameTextBox.Value = _cfg.SpawnParameters.FileName
            End If

            If .FileRefID IsNot Nothing Then
               .FileSizeTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILESIZETEXT, True)
            End If


            ' Loading values from code is not a user edit, so the screen starts clean.
            WFSV.IsSuppressEvents = False
            IsDirty = False


         End With
      End Sub

      Sub SetControlInitialValues()

      End Sub

      ''' <summary>
      ''' Returns True only when no errors were collected; if any were, all of them are shown in one
      ''' box, joined by new lines.
      ''' </summary>
      Function Main_PreSave() As Boolean
         Dim Fields = _cfg.Fields
         Dim errors As New List(Of String)



         If errors.Count > 0 Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
         End If

         Return errors.Count = 0
      End Function

      Function Main_Save() As Boolean
         Dim Fields = _cfg.Fields
         Dim result As ProcResult

         ' Arguments are positional and must stay in Save's parameter order; the sixth is passed
         ' as Nothing and SourceFilePath is not sent.
         result = APSV.DataLayer.FileRef.Save(
                        Fields.FileChecksum,
                        Fields.FileExtensionTextBox.Value,
                        Fields.FileNameTextBox.Value,
                        Fields.FileRefID,
                        Fields.FileSubTypeID,
                        Nothing,
                        Fields.FileSizeMB,
                        Fields.ClientID
                        )

         If result.Success Then
            ' Keeping the new ID means later refreshes take the cached-record branch and later
            ' saves pass this ID.
            Fields.FileRefID = result.ReturnValue
            IsDirty = False
         Else
            ' Only failures that are not validation failures are logged; validation messages go
            ' only to the user.
            If result.IsNotValidation Then
               MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\FileRef\FileRef.Editor\DataBinder.vb", "Main_Save")
            End If

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
         End If

         ' Copied whether or not the save succeeded.
         _cfg.HasRowVersionValidation = result.HasRowVersionValidation

         Return result.Success

      End Function


   End Class
End Namespace
