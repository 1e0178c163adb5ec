' Reloads three client-scoped grids on the details screen: foreign-asset model groups,
' foreign-asset model group items and repat-asset model groups. All three methods follow one
' pattern. Each refreshes the grid's combo columns and fetches rows from the data layer for the
' current ClientID using the screen's filter controls. It then adds bookkeeping columns and merges
' any rows held in the grid's ErrorData into the fresh table before rebinding. State is shared
' through _cfg and its Fields, the per-grid _DATA cache holders and the column permission objects,
' and any failure flags _cfg for abort, which leads to MainForm.ScreenCriticalError.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums.RalnoRo
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers.DAL
Imports GALROREN.Common.Structures
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers.Controls
Imports GALROREN.Common.RalnoRoData
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base
Imports Telerik.WinControls

Namespace Client.Details
Partial Public Class DataBinder


#Region " Refresh Macros "


	''' <summary>
	''' Rebinds the foreign-asset model group grid. With no ClientID the grid is only hidden.
	''' Otherwise it is loaded, any ErrorData rows are merged in, and the grid's insert and dirty
	''' state is set by whether such rows existed.
	''' </summary>
	Public Sub Refresh_ModelGroup_ForeignAssetGrid()
		Dim iFields As Fields = _cfg.Fields

		Try

			RefreshGridCombos_ModelGroup_ForeignAssetGrid()

            If iFields.ClientID IsNot Nothing Then

                RefreshGridCombos_ModelGroup_ForeignAssetGrid() 'Call this to ensure that items did not end up in display member of BoxCBE inside the grid.

				' Arguments are positional: three leading Nothing values, the ClientID, the
				' foreign-asset flag in fifth place, False in sixth and seventh, and the active
				' checkbox state last. The result replaces the cached item, and the rest of the
				' method reads it back through the same holder.
				ModelGroup_ForeignAssetGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, Nothing,
																				iFields.ClientID,
																				iFields.ModelGroup_ForeignAsset_IsForeignAssetModelGroupFilter,
																				False,
																				False,
																				iFields.ModelGroup_ForeignAsset_IsActiveFilterCheckBox.IsChecked)


				' A failed fetch becomes a ScreenDataException built from the cache item, so the
				' catch below can pass its message, parameter text and user message to the abort
				' handling.
				If Not ModelGroup_ForeignAssetGrid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(ModelGroup_ForeignAssetGrid_DATA.CacheItem, False, False)
				End If

				' Runtime permission is set to Enabled only on the loaded path; visibility comes
				' from the design permission set further down, and both take effect when
				' ApplyPermissionType runs.
				iFields.ModelGroup_ForeignAssetGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

				' Set Grid fields with data extensions
				Dim dt As DataTable = ModelGroup_ForeignAssetGrid_DATA.CacheItem.Data
				' Adding a column with a DefaultValue fills rows already in the table, so every
				' fetched row starts valid, not deleted, unchanged, unflagged and with empty error
				' text. Columns.Add throws if the fetched table already has a column of the same
				' name.
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' When the grid still holds ErrorData rows, they are merged into the fresh table
				' before it is rebound.
				If iFields.ModelGroup_ForeignAssetGrid.ErrorData IsNot Nothing Then
					Dim itemErrors As Generic.List(Of String) = New Generic.List(Of String)()
					For Each dr As DataRow In iFields.ModelGroup_ForeignAssetGrid.ErrorData.Rows
						' The row's ModelGroupID decides its handling: a match in the fresh table
						' is overwritten, an ID with no match is reported to the user, and a null
						' ID is inserted as a new row.
						Dim modelGroupID As Integer? = dr.Field(Of Integer?)(Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID.ColumnName)
						If modelGroupID IsNot Nothing Then
							' A null ModelGroupID in dt makes the nullable comparison yield
							' Nothing, which the Where clause treats as no match, so fetched rows
							' without an ID are never overwritten.
							Dim foundRows As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows
																		Where row.Field(Of Integer?)((Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID.ColumnName)) = modelGroupID

							Dim foundRowsGrid = From row As DataRow In foundRows Select row
							If foundRowsGrid.Any Then
								' Only the first match is overwritten. ItemArray copies values by
								' position, so ErrorData must have the same column order as dt
								' after the five added columns.
								dt.Rows(dt.Rows.IndexOf(foundRowsGrid(0))).ItemArray = dr.ItemArray
							Else
								Dim errorMessage As String = dr.Field(Of String)(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Each lost row gets one entry: the ID column name, the ID and a
								' line break, plus the error text from its first '*' onward when
								' it has one. For ID 42 and error text "abc*def" the entry is the
								' column name, ": 42", a new line, then "*def" and a new line.
								itemErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID.ColumnName, modelGroupID, ControlChars.NewLine, If(errorMessage IsNot Nothing AndAlso errorMessage.IndexOf("*"c) >= 0, errorMessage.Substring(errorMessage.IndexOf("*"c)) & ControlChars.NewLine, "")))
							End If
						Else
							'Items that do not have a Business ID (e.g. A.K.A. new Items) are placed at the top
							Dim newRow As DataRow = dt.NewRow()
							newRow.ItemArray = dr.ItemArray
							' Every insert goes to index 0, so null-ID rows end up in reverse
							' order: error rows A then B appear on the grid as B above A.
							dt.Rows.InsertAt(newRow, 0)
						End If
					Next

					' Shown once after the loop, listing every error row whose ID no longer exists
					' in the fetched data.
					If itemErrors.Count > 0 Then
						MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, itemErrors.ToArray())), False)
					End If

					' The error button column is read-only when at least one error row reached the
					' grid, matched or new, and hidden when every error row was lost. With 3 error
					' rows and 1 unmatched, 3 > 1 gives read-only; with 2 rows and 2 unmatched it
					' is hidden.
					If iFields.ModelGroup_ForeignAssetGrid.ErrorData.Rows.Count > itemErrors.Count Then
						Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					Else
						Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					' While merged error rows are shown the grid is dirty and does not allow
					' inserts; without them it is clean and insertable.
					iFields.ModelGroup_ForeignAssetGrid.IsInsertable = False
					iFields.ModelGroup_ForeignAssetGrid.IsDirty = True
				Else
					Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					iFields.ModelGroup_ForeignAssetGrid.IsInsertable = True
					iFields.ModelGroup_ForeignAssetGrid.IsDirty = False
				End If

				' ErrorData is cleared before rebinding so a later refresh does not merge the same
				' rows again.
				iFields.ModelGroup_ForeignAssetGrid.ErrorData = Nothing
				' dt now holds the fetched rows with the error rows merged in and the new ones at
				' the top.
				iFields.ModelGroup_ForeignAssetGrid.RefreshGrid(dt, Nothing)

				iFields.ModelGroup_ForeignAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

			Else
				' Without a ClientID nothing is fetched and the grid is not rebound here, only
				' hidden.
				iFields.ModelGroup_ForeignAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

			End If

			' Runs on both branches so the Enabled or Hidden design setting chosen above takes
			' effect.
			iFields.ModelGroup_ForeignAssetGrid.ControlPermissions.ApplyPermissionType()

		Catch ex As ScreenDataException
			' ScreenDataException carries the details of the failed data layer result; any other
			' exception is passed on with no extra text.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
		Catch exInner As Exception
			_cfg.SetAbortAndClose(exInner, Nothing, Nothing, Nothing, Nothing)
		Finally
			' Checked in Finally whether or not this method caught anything, so an abort flag
			' already set on _cfg also leads to ScreenCriticalError.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Same flow as Refresh_ModelGroup_ForeignAssetGrid for the model group item grid. Rows are
	''' keyed on ModelGroupItemID instead of ModelGroupID.
	''' </summary>
	Public Sub Refresh_ModelGroupItem_ForeignAssetGrid()
		Dim iFields As Fields = _cfg.Fields

		Try

			RefreshGridCombos_ModelGroupItem_ForeignAssetGrid()

            If iFields.ClientID IsNot Nothing Then

                RefreshGridCombos_ModelGroupItem_ForeignAssetGrid() 'Call this to ensure that items did not end up in display member of BoxCBE inside the grid.

				' Filters come from the SelectedValue of the asset type and model group combo
				' boxes, the ClientID, the foreign-asset flag and the not-default checkbox. The
				' fourth argument is Nothing and the sixth and seventh are False.
				ModelGroupItem_ForeignAssetGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ModelGroupItem.Get(iFields.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.SelectedValue,
																				iFields.ClientID,
																				iFields.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.SelectedValue,
																				Nothing,
																				iFields.ModelGroupItem_ForeignAsset_IsForeignAssetModelGroupFilter,
																				False,
																				False,
																				iFields.ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox.IsChecked)


				If Not ModelGroupItem_ForeignAssetGrid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(ModelGroupItem_ForeignAssetGrid_DATA.CacheItem, False, False)
				End If

				iFields.ModelGroupItem_ForeignAssetGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

				' Set Grid fields with data extensions
				Dim dt As DataTable = ModelGroupItem_ForeignAssetGrid_DATA.CacheItem.Data
				' The same five columns and defaults as the model group grid. The merge below
				' copies ErrorData rows by position, so their layout must match dt including these
				' columns.
				dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				If iFields.ModelGroupItem_ForeignAssetGrid.ErrorData IsNot Nothing Then
					Dim itemErrors As Generic.List(Of String) = New Generic.List(Of String)()
					For Each dr As DataRow In iFields.ModelGroupItem_ForeignAssetGrid.ErrorData.Rows
						Dim modelGroupItemID As Integer? = dr.Field(Of Integer?)(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID.ColumnName)
						If modelGroupItemID IsNot Nothing Then
							Dim foundRows As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows
																		Where row.Field(Of Integer?)((Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID.ColumnName)) = modelGroupItemID

							Dim foundRowsGrid = From row As DataRow In foundRows Select row
							If foundRowsGrid.Any Then
								' The first row with a matching ModelGroupItemID is overwritten;
								' any further rows with that ID keep their fetched values.
								dt.Rows(dt.Rows.IndexOf(foundRowsGrid(0))).ItemArray = dr.ItemArray
							Else
								Dim errorMessage As String = dr.Field(Of String)(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
								itemErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID.ColumnName, modelGroupItemID, ControlChars.NewLine, If(errorMessage IsNot Nothing AndAlso errorMessage.IndexOf("*"c) >= 0, errorMessage.Substring(errorMessage.IndexOf("*"c)) & ControlChars.NewLine, "")))
							End If
						Else
							'Items that do not have a Business ID (e.g. A.K.A. new Items) are placed at the top
							Dim newRow As DataRow = dt.NewRow()
							newRow.ItemArray = dr.ItemArray
							' As in the model group grid, null-ID error rows are stacked at the
							' top in reverse order.
							dt.Rows.InsertAt(newRow, 0)
						End If
					Next

					If itemErrors.Count > 0 Then
						MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, itemErrors.ToArray())), False)
					End If

					' The error button is read-only when any error row reached the grid and hidden
					' when every one was unmatched.
					If iFields.ModelGroupItem_ForeignAssetGrid.ErrorData.Rows.Count > itemErrors.Count Then
						Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					Else
						Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					iFields.ModelGroupItem_ForeignAssetGrid.IsInsertable = False
					iFields.ModelGroupItem_ForeignAssetGrid.IsDirty = True
				Else
					Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					iFields.ModelGroupItem_ForeignAssetGrid.IsInsertable = True
					iFields.ModelGroupItem_ForeignAssetGrid.IsDirty = False
				End If

				' Cleared before RefreshGrid so these error rows are merged only once.
				iFields.ModelGroupItem_ForeignAssetGrid.ErrorData = Nothing
				iFields.ModelGroupItem_ForeignAssetGrid.RefreshGrid(dt, Nothing)

				iFields.ModelGroupItem_ForeignAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

			Else
				iFields.ModelGroupItem_ForeignAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

			End If

			' Applies the Enabled or Hidden setting from whichever branch ran.
			iFields.ModelGroupItem_ForeignAssetGrid.ControlPermissions.ApplyPermissionType()

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
		Catch exInner As Exception
			_cfg.SetAbortAndClose(exInner, Nothing, Nothing, Nothing, Nothing)
		Finally
			' Also fires for an abort flag set before this method ran.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Same flow as Refresh_ModelGroup_ForeignAssetGrid for the repat-asset model group grid, with
	''' its own filters, cache holder and column set.
	''' </summary>
	Public Sub Refresh_ModelGroup_RepatAssetGrid()
		Dim iFields As Fields = _cfg.Fields

		Try

			RefreshGridCombos_ModelGroup_RepatAssetGrid()

            If iFields.ClientID IsNot Nothing Then

                RefreshGridCombos_ModelGroup_RepatAssetGrid() 'Call this to ensure that items did not end up in display member of BoxCBE inside the grid.

				' Differs from the foreign-asset call only in its flags: False in fifth place and
				' the repat flag in seventh, with the repat active checkbox state last.
				ModelGroup_RepatAssetGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, Nothing,
																				iFields.ClientID,
																				False,
																				False,
																				iFields.ModelGroup_RepatAsset_IsRepatAssetModelGroupFilter,
																				iFields.ModelGroup_RepatAsset_IsActiveFilterCheckBox.IsChecked)


				If Not ModelGroup_RepatAssetGrid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(ModelGroup_RepatAssetGrid_DATA.CacheItem, False, False)
				End If

				iFields.ModelGroup_RepatAssetGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

				' Set Grid fields with data extensions
				Dim dt As DataTable = ModelGroup_RepatAssetGrid_DATA.CacheItem.Data
				' Existing rows take these defaults; a column name already present in the fetched
				' table makes Columns.Add throw.
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				If iFields.ModelGroup_RepatAssetGrid.ErrorData IsNot Nothing Then
					Dim itemErrors As Generic.List(Of String) = New Generic.List(Of String)()
					For Each dr As DataRow In iFields.ModelGroup_RepatAssetGrid.ErrorData.Rows
						Dim modelGroupID As Integer? = dr.Field(Of Integer?)(Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID.ColumnName)
						If modelGroupID IsNot Nothing Then
							Dim foundRows As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows
																		Where row.Field(Of Integer?)((Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID.ColumnName)) = modelGroupID

							Dim foundRowsGrid = From row As DataRow In foundRows Select row
							If foundRowsGrid.Any Then
								' Positional copy of the error row over the first fetched row with
								' the same ModelGroupID.
								dt.Rows(dt.Rows.IndexOf(foundRowsGrid(0))).ItemArray = dr.ItemArray
							Else
								Dim errorMessage As String = dr.Field(Of String)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
								itemErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID.ColumnName, modelGroupID, ControlChars.NewLine, If(errorMessage IsNot Nothing AndAlso errorMessage.IndexOf("*"c) >= 0, errorMessage.Substring(errorMessage.IndexOf("*"c)) & ControlChars.NewLine, "")))
							End If
						Else
							'Items that do not have a Business ID (e.g. A.K.A. new Items) are placed at the top
							Dim newRow As DataRow = dt.NewRow()
							newRow.ItemArray = dr.ItemArray
							' Index 0 again, so later null-ID rows sit above earlier ones.
							dt.Rows.InsertAt(newRow, 0)
						End If
					Next

					If itemErrors.Count > 0 Then
						MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, itemErrors.ToArray())), False)
					End If

					' Read-only when the count of error rows exceeds the count that could not be
					' placed, hidden otherwise.
					If iFields.ModelGroup_RepatAssetGrid.ErrorData.Rows.Count > itemErrors.Count Then
						Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					Else
						Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					iFields.ModelGroup_RepatAssetGrid.IsInsertable = False
					iFields.ModelGroup_RepatAssetGrid.IsDirty = True
				Else
					Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					iFields.ModelGroup_RepatAssetGrid.IsInsertable = True
					iFields.ModelGroup_RepatAssetGrid.IsDirty = False
				End If

				' Cleared before rebinding so the merge is not repeated on the next refresh.
				iFields.ModelGroup_RepatAssetGrid.ErrorData = Nothing
				iFields.ModelGroup_RepatAssetGrid.RefreshGrid(dt, Nothing)

				iFields.ModelGroup_RepatAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

			Else
				iFields.ModelGroup_RepatAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

			End If

            ' Applies the chosen permissions whether the grid was loaded or hidden.
            iFields.ModelGroup_RepatAssetGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch exInner As Exception
            ' Non-screen exceptions carry no message details into the abort.
            _cfg.SetAbortAndClose(exInner, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Any abort flag on _cfg, including one set earlier, ends in ScreenCriticalError.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

	End Sub

#End Region


End Class
End Namespace
