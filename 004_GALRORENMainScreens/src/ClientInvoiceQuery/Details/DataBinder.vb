' Drives a client invoice query detail screen. LoadScreenData puts the single query record in
' SCREENDATA, and RefreshControls copies its values into the screen fields.
' Refresh_ClientInvoiceQueryFileGrid fills the attached-files grid and merges back rows that
' failed on the previous save. ClientInvoiceQueryFileGrid_Save deletes the rows flagged for
' deletion and parks failures in the grid's ErrorData, which the next grid refresh consumes once.
' SaveFile uploads the list-box files and links each one to the query. All methods share
' _cfg.Fields, and RefreshControls must load the cache before reading from it.
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DropDownLists
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.IO
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Entities
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Microsoft.VisualBasic.ApplicationServices

Namespace ClientInvoiceQuery.Details
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Within this class the flag is only ever set to False, in the constructor and at the end
		''' of RefreshControls; the grid keeps its own separate IsDirty.
		''' </summary>
		Private _IsDirty As Boolean = False
		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set
				_IsDirty = Value
			End Set
		End Property

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub


		''' <summary>
		''' With an ID, the lookup must succeed and return exactly one row, or a ScreenDataException
		''' is thrown; this method does not catch it. Without an ID the cache is cleared, so the
		''' later reads in RefreshControls are all skipped.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .ClientInvoiceQueryID.HasValue Then
					Dim screenCacheItem As CacheItem = APSV.DataLayer.ClientInvoiceQuery.Get(.ClientInvoiceQueryID)
					If screenCacheItem.Success = False Then Throw New ScreenDataException(screenCacheItem)
					' A lookup that succeeds but returns zero or several rows is rejected here.
					If screenCacheItem.IsSingleRow = False Then Throw New ScreenDataException(screenCacheItem, True)
					SCREENDATA.CacheItem = screenCacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub


		Public Sub RefreshControls()
			With _cfg.Fields
				' Field assignments below would otherwise fire change handlers, so the flag has to
				' be switched back off on each exit path, including the early abort return.
				WFSV.IsSuppressEvents = True

				' Only the first refresh clears the fields and takes the ID from the spawn
				' parameters; later refreshes keep whatever ID the fields already hold.
				If Not _cfg.IsInitialised Then
					.ClientInvoiceID = Nothing
					.ClientInvoiceQueryID = Nothing
					.SubitleText = Nothing
					.FileSubTypeID = Nothing
					.QueryByTextTextBox.Value = Nothing
					.QueryClosedByUserDisplayNameTextBox.Value = Nothing
					.QueryClosedNotesTextBox.Value = Nothing
					.QueryNotesTextBox.Value = Nothing
					.ClientInvoiceQueryID = _cfg.SpawnParameters.ClientInvoiceQueryID


				End If

				' Must run before the reads below, because they all come from
				' SCREENDATA.CacheItem.
				LoadScreenData()


				' The abort flag is checked here so no field is read from a cache that should not
				' be used.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If


				If .ClientInvoiceQueryID.HasValue Then
					.ClientInvoiceID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(GALROREN.Common.DAL.Silos.ClientInvoiceQuery.Fields.CLIENTINVOICEID, True)
				End If
				If .ClientInvoiceQueryID.HasValue Then
					.SubitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceQuery.Fields.SUBITLETEXT, True)
				End If
				' Together with the next check, FileSubTypeID is set to the query-file subtype on
				' the first refresh whether or not an ID exists, and is left alone afterwards;
				' SaveFile uploads with this value.
				If .ClientInvoiceQueryID.HasValue AndAlso Not _cfg.IsInitialised Then
					.FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ClientInvoiceQueryFile)
				End If
				If Not .ClientInvoiceQueryID.HasValue AndAlso Not _cfg.IsInitialised Then
					.FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ClientInvoiceQueryFile)
				End If
				If .ClientInvoiceQueryID.HasValue Then
					.QueryByTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYBYTEXT, True)
				End If
				If .ClientInvoiceQueryID.HasValue Then
					.QueryClosedByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYCLOSEDBYUSERDISPLAYNAME, True)
				End If
				If .ClientInvoiceQueryID.HasValue Then
					.QueryClosedNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYCLOSEDNOTES, True)
				End If
				If .ClientInvoiceQueryID.HasValue Then
					.QueryNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYNOTES, True)
				End If

				WFSV.IsSuppressEvents = False
				' Freshly loaded values count as unchanged.
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		''' <summary>
		''' Without a query ID the grid is hidden, since there is nothing to list files for.
		''' Failures from either branch end in SetAbortAndClose and a critical-error call in
		''' Finally.
		''' </summary>
		Public Sub Refresh_ClientInvoiceQueryFileGrid()
			With _cfg.Fields
				Try
					If .ClientInvoiceQueryID.HasValue Then
						ClientInvoiceQueryFileGrid_DATA.CacheItem = APSV.DataLayer.ClientInvoiceQueryFile.Get(.ClientInvoiceQueryID)
						If ClientInvoiceQueryFileGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(ClientInvoiceQueryFileGrid_DATA.CacheItem)
						.ClientInvoiceQueryFileGrid.ControlPermissions.RuntimePermissionType = PermissionType.Normal
						Dim DataTable As DataTable = ClientInvoiceQueryFileGrid_DATA.CacheItem.Data
						' Client-side status columns: fetched rows start valid, not deleted,
						' unchanged and error-free. The ItemArray copies below rely on ErrorData
						' having this same column layout.
						DataTable.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						DataTable.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						DataTable.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						DataTable.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						DataTable.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						' ErrorData holds the rows that failed during the last
						' ClientInvoiceQueryFileGrid_Save.
						If .ClientInvoiceQueryFileGrid.ErrorData IsNot Nothing Then
							Dim customErrMsg As New List(Of String)
							' handle server side Validation errors 
							For Each errRow As DataRow In .ClientInvoiceQueryFileGrid.ErrorData.Rows
								Dim rowPKValue As Int32? = errRow.Field(Of Int32?)(Fields.ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryFileID.ColumnName)

								' A key means the row exists in the database and must be matched.
								' A null key is a row that was never saved, so it is simply
								' inserted.
								If rowPKValue IsNot Nothing Then
									' need to try to find the matching row and replace it
									Dim newMatchRows = From row As DataRow In DataTable.Rows
													   Let fieldValue = row.Field(Of Int32?)(Fields.ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryFileID.ColumnName)
													   Where fieldValue = rowPKValue
													   Select row

									' The failed row's key is no longer in the fresh data, so its
									' error can only be reported in a message.
									If newMatchRows.Any = False Then
										' The row has been deleted on another machine, need to log this problem
										Dim errMsg As String = errRow.Field(Of String)(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' For example, key 42 gives "ClientInvoiceQueryFileID:
										' 42", a line break, then the error text from its first
										' '*' onward.
										customErrMsg.Add(String.Format("{0}: {1}{2}{3}", Fields.ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryFileID.ColumnName, rowPKValue, vbCrLf, errMsg.Substring(errMsg.IndexOf("*"c)) & vbCrLf & ""))
									Else
										' The whole fresh row is overwritten with the failed row's
										' values, so the user sees its error flag and text again.
										DataTable.Rows(DataTable.Rows.IndexOf(newMatchRows(0))).ItemArray = errRow.ItemArray
									End If
								Else
									' just move the row to the grid
									Dim newRow As DataRow = DataTable.NewRow
									newRow.ItemArray = errRow.ItemArray
									' Unsaved failed rows go to the top of the grid.
									DataTable.Rows.InsertAt(newRow, 0)
								End If
							Next
							If customErrMsg.Count > 0 Then
								' some errors could not be found on the grid ... a sync error, need to inform the user
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, customErrMsg.ToArray)}")
							End If

							' The error button column is shown read-only only if at least one
							' error row landed on the grid. For example, 3 error rows with 3
							' unmatched leaves it hidden.
							If .ClientInvoiceQueryFileGrid.ErrorData.Rows.Count > customErrMsg.Count Then
								Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
							End If
							' Marked dirty so the restored rows are saved again.
							.ClientInvoiceQueryFileGrid.IsDirty = True

						Else
							Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
							.ClientInvoiceQueryFileGrid.IsDirty = False
						End If

						' Cleared so the same errors are merged only once.
						.ClientInvoiceQueryFileGrid.ErrorData = Nothing

						.ClientInvoiceQueryFileGrid.RefreshGrid(DataTable)
						.ClientInvoiceQueryFileGrid.ControlPermissions.DesignPermissionType = PermissionType.Normal
					Else
						.ClientInvoiceQueryFileGrid.ControlPermissions.DesignPermissionType = PermissionType.None
					End If

					.ClientInvoiceQueryFileGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)

				Finally
					' Runs for both caught exception types and for an abort flag already set
					' elsewhere.
					If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

				End Try
			End With
		End Sub

		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.SubitleText
		End Function

		''' <returns>This routine may be entered if any grid is dirty, return True if all grids update successfully</returns>
		Public Function ClientInvoiceQueryFileGrid_Save() As Boolean
			' Only deletions are processed. Each row flagged COLUMN_ISDELETED is deleted by its
			' key; successes are counted, and failures get their error text and flag and are
			' copied into ErrorData. A grid that is not dirty just returns IsSuccess without
			' resetting the counts.
			With _cfg.Fields
				If .ClientInvoiceQueryFileGrid.IsDirty Then
					.ClientInvoiceQueryFileGrid.ResetCounts()
					For Each deletedRowGrid As DataRow In (From deletedRow As DataRow In .ClientInvoiceQueryFileGrid.Data
																Where deletedRow.Field(Of Boolean?)(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
																Select deletedRow)
						Dim result As ProcResult = APSV.DataLayer.ClientInvoiceQueryFile.Delete(deletedRowGrid.Field(Of Int32?)(GALROREN.Common.DAL.Silos.ClientInvoiceQueryFile.Fields.CLIENTINVOICEQUERYFILEID))
						If result.Success Then
							.ClientInvoiceQueryFileGrid.SuccessCount += 1
						Else
							' Only non-validation failures are logged; validation messages are
							' shown on the row instead.
							If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
							deletedRowGrid.SetField(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
							deletedRowGrid.SetField(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							If .ClientInvoiceQueryFileGrid.ErrorData Is Nothing Then
								' Clone copies the table structure without rows, so ErrorData
								' holds only the failed rows imported next.
								.ClientInvoiceQueryFileGrid.ErrorData = .ClientInvoiceQueryFileGrid.Data.Clone()
							End If
							.ClientInvoiceQueryFileGrid.ErrorData.ImportRow(deletedRowGrid)
							.ClientInvoiceQueryFileGrid.ErrorCount += 1
						End If
					Next
				End If
				Return .ClientInvoiceQueryFileGrid.IsSuccess
			End With
		End Function

		Friend Sub SaveFile(success As Boolean)
			With _cfg.Fields
				' *************************************************************************
				' The FileId and ClientId is read from the listBox Tag value ...
				' SO, the listBox tag is 3 values: Item1 = FileID, Item2 = FullFileName, Item3 = ClientID
				' Thus: show this listbox only if you want a client specific upload
				' Usage: objFilesList.AddFile(FileID, FullFileName, ClientID)
				'
				' If you are not loading files into the listBox, then obviously return Item Zero
				' as the file ID
				' *************************************************************************
				If success Then
					' Loops over a copy of the items. A file whose upload fails critically is
					' skipped, so no link record is created for it.
					For Each fileItem As ListBoxItem In .FileListBox.Items.ToList
						' A null key makes Save create a new link row for every uploaded file.
						Dim pkValue As Int32? = Nothing
						Dim fileName As String = fileItem.Item2

						Dim uploadResult As FileUploadHelperResult = FileUploadHelper.UploadFile(fileName, .FileSubTypeID, Nothing, Nothing, Nothing, False, Nothing)
						If uploadResult.IsCriticalError Then
							.UpdateErrorList.Add(uploadResult.CriticalErrorMessage)
							Continue For
						End If

						'To update ClientInvoiceQuery please edit the procedure below otherwise it will be overwritten the next time the code is generated
						Dim result As ProcResult = APSV.DataLayer.ClientInvoiceQueryFile.Save(pkValue, .ClientInvoiceQueryID, uploadResult.FileRefID)
						' Nothing further is needed on success.
						If result.Success Then
						Else
							If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
							.UpdateErrorList.Add($"{"An error occurred while"} saving '{System.IO.Path.GetFileName(fileItem.Item2)}':{vbCrLf}{result.ErrorMessage}")
						End If
					Next

					' All collected upload and link errors are shown together in one message.
					If .UpdateErrorList.Count > 0 Then
						MessageBoxHelper.ShowOK($"Error(s) occurred while uploading the file(s):{vbCrLf & vbCrLf}{String.Join(vbCrLf & vbCrLf, .UpdateErrorList.ToArray)}")
					End If
				End If

			End With
		End Sub

	End Class
End Namespace
