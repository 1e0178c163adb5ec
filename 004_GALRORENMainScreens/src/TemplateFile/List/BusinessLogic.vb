' Handles the template file list screen: opening the editor dialog to add or edit an entry,
' reloading the grid, and the grid's view, download and edit buttons. Every handler reaches
' controls through the shared configuration's Fields. After an editor dialog, the list is
' refreshed unless the dialog was cancelled without reporting a row-version check. A download
' looks up the file reference record, copies the stored file into the user's Downloads folder and
' opens that folder. Failures return as result objects, and the click handler shows any message
' they carry.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Security

Namespace TemplateFile.List
Public Class BusinessLogic

	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region " Control / form events "

	''' <summary>
	''' The editor opens with empty spawn parameters and no TemplateFileID, unlike the edit button.
	''' </summary>
	Public Sub ADDTEMPLATEFILEBUTTON_Click(sender As Object, e As EventArgs)
		Dim Fields As Fields = _cfg.Fields
		Dim screenResult As RalnoRo.WinForms.Layout.Screens.ScreenResult = _
		   RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
		    GetType(GALROREN.Main.Screens.TemplateFile.Editor.Configuration),
		    New GALROREN.Main.Screens.TemplateFile.Editor.SpawnParameters())

		' Even a cancelled dialog triggers a refresh when it reports row-version validation.
		If (screenResult.Result <> DialogResult.Cancel) OrElse screenResult.HasRowVersionValidation Then
			_cfg.Refresh()
		End If

	End Sub

	''' <summary>
	''' F11 and Alt+C leave early; any exception goes to SetAbortAndClose, and the Finally block
	''' reports a critical error whenever the configuration is marked to abort.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		Try
			Dim Fields As Fields = _cfg.Fields

			Select Case e.KeyCode
				Case Keys.F11
					Exit Sub


			End Select
			Select Case True
				Case e.Alt And e.KeyCode = Keys.C
					Exit Sub


			End Select
		Catch dataEx As Structures.ScreenDataException
			' A ScreenDataException passes its message, parameter text and user message on; any
			' other exception passes only itself.
			_cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region

#Region " Data Panel "

	Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
		Dim Fields As Fields = _cfg.Fields

		' The grid is initialised on first use, before its dirty state is read.
		If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()

		' The data reloads when the configuration is not initialised, the grid is dirty or the
		' data is invalid, and only after a reload does the grid's dependency permission become
		' Amendable.
		If (Not _cfg.IsInitialised OrElse Fields.Grid.IsDirty OrElse (Not Grid_DATA.IsValid())) Then
			_cfg.DataBinder.Refresh_Grid()
			Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Amendable
		End If
	End Sub

#End Region

#Region " Grid Events "

	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
		Dim Fields As Fields = _cfg.Fields
		Dim buttonClick_Result As Structures.ICustomMethodResult
		Select Case buttonName
			' Exceptions from the download are logged here and not passed on.
			Case "GRID_DOWNLOADFILEBUTTON"
				Try
					buttonClick_Result = _cfg.BusinessLogic.Grid_DownloadFileButton_Action(row)
					If buttonClick_Result.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(buttonClick_Result.UserMessage, False)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
				End Try

			Case "GRID_VIEWFILEBUTTON"
				MainFormHelpers.ViewItem(row.Value(Fields.Grid_Columns.FileRefID))

			Case "GRID_EDITTEMPLATEFILEBUTTON"
				' A row without a TemplateFileID does nothing.
				If row.Value(Fields.Grid_Columns.TemplateFileID) Is Nothing Then
					' --- add action, no item selected
				Else
					Dim screenResult As RalnoRo.WinForms.Layout.Screens.ScreenResult = _
					   RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
					    GetType(GALROREN.Main.Screens.TemplateFile.Editor.Configuration),
					    New GALROREN.Main.Screens.TemplateFile.Editor.SpawnParameters With {.TemplateFileID = row.Value(Fields.Grid_Columns.TemplateFileID)})

					If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
						_cfg.Refresh()
					End If

				End If
		End Select
	End Sub

	Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
		Dim Fields As Fields = _cfg.Fields
		' AndAlso binds tighter than OrElse, so Amendable alone is enough, while ReadOnly also
		' needs the button to be neither a data action nor modal.
		If Fields.Grid_Columns.EditTemplateFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Amendable OrElse Fields.Grid_Columns.EditTemplateFileButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
			 AndAlso Not Fields.Grid_Columns.EditTemplateFileButton.IsDataAction _
			 AndAlso Not Fields.Grid_Columns.EditTemplateFileButton.ControlPermissions.IsModal Then

			Grid_ButtonClick(sender, "GRID_EDITTEMPLATEFILEBUTTON", row)
		End If
	End Sub

	Public Function Grid_DownloadFileButton_Action(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Structures.ICustomMethodResult
		Dim Fields As Fields = _cfg.Fields
		Dim fileRefID As Integer? = row.Value(Fields.Grid_Columns.FileRefID)
		' This resolves to the profile folder followed by \Downloads\ with a trailing backslash.
		Dim downloadPath As String = $"{Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)}\Downloads\"

		' With no FileRefID, no lookup happens and a validation message is returned instead.
		If Not fileRefID.HasValue Then
			Return New Structures.CustomMethodValidation($"{"An error occurred while"} downloading the file:{vbCrLf}{vbCrLf}* This file has no FileRefID")
		End If

		Dim cache As DAL.Framework.CacheItem = Helpers.APSV.DataLayer.FileRef.Get(fileRefID, Nothing)
		If Not cache.Success Then
			Return New Structures.CustomMethodError(cache)

		ElseIf Not Helpers.GeneralHelpers.IsSingleRow(cache.Data) Then
			Return New Structures.CustomMethodSingleRowDataError(cache)
		Else

			' The storage name, file name and extension all come from the one file reference row,
			' and the target is the Downloads folder.
			Dim fileResult As Structures.JobHelperResult = (New Helpers.BlobStorageHelper(5, Nothing)).DownloadFile(
																					 cache.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME),
																					 cache.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILENAME),
																					 cache.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILEEXTENSION),
																					 downloadPath,
																					 Nothing)

			' Only a critical error counts as a failure; any other result opens the folder and
			' reports success.
			If fileResult.IsCriticalError Then
				Return New Structures.CustomMethodError(fileResult)
			Else
				MainFormHelpers.ViewFolder(downloadPath)
				Return New Structures.CustomMethodSuccess()

			End If
		End If
	End Function

#End Region

End Class
End Namespace
