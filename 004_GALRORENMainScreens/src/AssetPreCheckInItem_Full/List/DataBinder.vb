' Loads the data for the pre-check-in item list screen. Two refresh methods fetch rows that match
' the current filter panel values, each into its own grid, and RefreshMainFilters resets and
' repopulates the filter controls. Both grid refreshes pass the same thirteen filter values to the
' data layer. They then append five bookkeeping columns, merge in any rows the grid still holds in
' ErrorData, bind the table and apply permissions. A failure is recorded on the Configuration
' through SetAbortAndClose, and each Finally block then passes the screen to
' MainForm.ScreenCriticalError; Filters_IsValid decides whether the filter button is shown.
#Region " Imports "

Imports GALROREN.Common
Imports RalnoRo.WinForms.Base

#End Region

Namespace AssetPreCheckInItem_Full.List

	''' <summary>
	''' Holds no data of its own apart from the Configuration, so each method reads the current
	''' controls through _cfg.Fields every time it runs.
	''' </summary>
	Public Class DataBinder
		''' <summary>
		''' The screen's Configuration: supplies the Fields control set, the IsInitialised and abort
		''' flags, the spawn parameters and, in RefreshMainFilters, the DataBinder whose
		''' Filters_IsValid is called.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False

		Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		''' <summary>
		''' Rebuilds the main grid from the filter values, keeping error rows from the previous
		''' load. The result is stored in Grid_DATA.CacheItem rather than in a local.
		''' </summary>
		Public Sub Refresh_Grid()

			' Read once so every filter value below comes from the same Fields instance.
			Dim _fields As Fields = _cfg.Fields

			Try

                'CACHE THE DATA'
                Grid_DATA.CacheItem = _
                    GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.Get(
                        _fields.AddedFromDateFilterDatePicker.Value _
                        , _fields.AddedToDateFilterDatePicker.Value _
                        , _fields.CheckedInFromDateFilterDatePicker.Value _
                        , _fields.CheckedInToDateFilterDatePicker.Value _
                        , _fields.AddedByUIDFilterComboBox.SelectedValue _
                        , _fields.AssetModelIDFilterComboBox.SelectedValue _
                        , _fields.AssetSerialNoFilterTextBox.Value _
                        , _fields.AssetTypeIDFilterComboBox.SelectedValue _
                        , _fields.CheckedInByUIDFilterComboBox.SelectedValue _
                        , _fields.ConsignmentClientIDFilterComboBox.SelectedValue _
                        , _fields.ReturnReasonIDFilterComboBox.SelectedValue _
                        , _fields.TrackingCodeFilterTextBox.Value _
                        , _fields.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValue _
                        )

                ' A failed fetch becomes a ScreenDataException so that the first Catch below
                ' passes its message, parameter text and user message to SetAbortAndClose.
                If Grid_DATA.CacheItem.Success = False Then
                    Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
                End If

                ' Only the runtime permission is set here; it takes effect when
                ' ApplyPermissionType runs after the grid is bound.
                _fields.Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.Enabled

                ' Add custom columns to the table before refreshing the control'
                Dim table As Data.DataTable = Grid_DATA.CacheItem.Data

                ' IsValid'
                table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' IsDeleted'
                table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' HasChanged'
                table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' ErrorFlag'
                table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' ErrorText'
                table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' ErrorData holds rows from the previous load that carried errors. Because the
                ' five bookkeeping columns were added above, the fetched table has the same column
                ' layout as those rows, so ItemArray can be copied between them directly.
                If _fields.Grid.ErrorData Is Nothing = False Then

                    ' Collects one entry per error row whose ID no longer appears in the fetched
                    ' data; each entry is the ID column name and value, followed by the error
                    ' text.
                    Dim unableToInsertErrorList As New List(Of String)

                    ' Copy any errors from the existing grid to the new grid'
                    For Each dr As Data.DataRow In _fields.Grid.ErrorData.Rows

                        ' HACK according to research [http://support.telerik.com/support/Kb/Article/Default.aspx?ArticleId=1704]'
                        Dim id As Integer? = dr.Field(Of Integer?)(Fields.Grid_Columns.AssetPreCheckInItemID.ColumnName)
                        ' A row with an ID is an existing record and is matched by key; a row
                        ' without one is a record that was never saved, so there is nothing to
                        ' match it against.
                        If id.HasValue = True Then

                            ' Must copy by PK'
                            Dim drs = (From row As Data.DataRow In table.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.AssetPreCheckInItemID.ColumnName) = id Select row)
                            ' No fetched row has this ID, so the error cannot be shown in the grid
                            ' and is reported in the message box instead.
                            If drs.Any = False Then
                                Dim errorText As String = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Only the part of the error text from its first asterisk onward
                                ' is kept. For example, for ID 42 the entry is the ID column name,
                                ' ": 42", a newline, that text and another newline.
                                unableToInsertErrorList.Add(Fields.Grid_Columns.AssetPreCheckInItemID.ColumnName & ": " & id.Value.ToString & ControlChars.NewLine & (errorText.Substring(errorText.IndexOf("*"c)) & ControlChars.NewLine) & "")
                            Else
                                ' The whole fetched row is overwritten with the old error row, so
                                ' the user's edited values and the error flag and text replace
                                ' what was just loaded. Only the first match is used.
                                table.Rows(table.Rows.IndexOf(drs(0))).ItemArray = dr.ItemArray
                            End If
                        Else

                            ' Must insert new record at the start of the table'
                            Dim d As Data.DataRow = table.NewRow
                            ' The new row takes every column value from the error row, including
                            ' the bookkeeping columns.
                            d.ItemArray = dr.ItemArray
                            ' Each unsaved row is inserted at index 0, so they end up above the
                            ' fetched rows in reverse order: error rows A then B give a table that
                            ' begins B, A.
                            table.Rows.InsertAt(d, 0)
                        End If
                    Next

                    ' If there are records that could not be brought over to the new grid data table, list them for the user'
                    If unableToInsertErrorList.Count > 0 Then
                        ' All unmatched IDs are listed in one message, one entry after another,
                        ' and the refresh carries on afterwards.
                        Dim msg As String = "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.NewLine & ControlChars.NewLine & "Rows affected:" & ControlChars.NewLine & ControlChars.NewLine & String.Join(ControlChars.NewLine, unableToInsertErrorList.ToArray)
                        WinForms.Helpers.MessageBoxHelper.ShowOK(msg, False)
                    End If

                    ' The error button stays visible, read-only, while at least one error row was
                    ' placed in the grid. For example, 5 error rows with 2 unmatched gives 5 > 2,
                    ' so it shows; 5 with 5 unmatched, or 0 error rows, hides it.
                    If _fields.Grid.ErrorData.Rows.Count > unableToInsertErrorList.Count Then
                        ' Some rows have been reprocessed and the related error has been cleared'
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Invisible
                    End If
                    ' Any earlier error data marks the grid dirty, even when none of it could be
                    ' placed, because the grid may now hold values that differ from the fetched
                    ' data.
                    _fields.Grid.IsDirty = True
                Else
                    ' There is no error information'
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Invisible
                    ' A clean fetch with no carried errors leaves the grid matching the source
                    ' data.
                    _fields.Grid.IsDirty = False
                End If

				' Cleared before binding so that the next refresh does not merge the same errors
				' again.
				_fields.Grid.ErrorData = Nothing

                ' Refresh the grid with the data'
                _fields.Grid.RefreshGrid(table)

                ' Applies the Enabled runtime permission set above and the error button's design
                ' permission chosen in the merge step.
                _fields.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As Structures.ScreenDataException
                ' Data layer failures pass their parameter text and user message along, so the
                ' abort carries more detail than the generic case below.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
                ' Any other exception, including one raised while merging error rows, is recorded
                ' with the exception alone.
                _cfg.SetAbortAndClose(ex)
			Finally
				' The Finally block checks the flag, not whether an exception was caught, so an
				' abort flag that is already set on the Configuration also sends the screen to
				' ScreenCriticalError.
				If _cfg.IsAbortAndClose = True Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same sequence as Refresh_Grid, but the data comes from the export list source into the
		''' export grid, with that grid's own column definitions and ErrorData. A change to one
		''' method usually needs the same change in the other.
		''' </summary>
		Public Sub Refresh_AssetPreCheckInItem_ExportGrid()

			Dim _fields As Fields = _cfg.Fields

			Try

				'CACHE THE DATA'
				AssetPreCheckInItem_ExportGrid_DATA.CacheItem = _
                    GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.Get(
                        _fields.AddedFromDateFilterDatePicker.Value _
                        , _fields.AddedToDateFilterDatePicker.Value _
                        , _fields.CheckedInFromDateFilterDatePicker.Value _
                        , _fields.CheckedInToDateFilterDatePicker.Value _
                        , _fields.AddedByUIDFilterComboBox.SelectedValue _
                        , _fields.AssetModelIDFilterComboBox.SelectedValue _
                        , _fields.AssetSerialNoFilterTextBox.Value _
                        , _fields.AssetTypeIDFilterComboBox.SelectedValue _
                        , _fields.CheckedInByUIDFilterComboBox.SelectedValue _
                        , _fields.ConsignmentClientIDFilterComboBox.SelectedValue _
                        , _fields.ReturnReasonIDFilterComboBox.SelectedValue _
                        , _fields.TrackingCodeFilterTextBox.Value _
                        , _fields.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValue _
                        )

				' Same failure path as the main grid: the exception is raised and caught below,
				' and the Finally block decides whether to close the screen.
				If AssetPreCheckInItem_ExportGrid_DATA.CacheItem.Success = False Then
					Throw New Structures.ScreenDataException(AssetPreCheckInItem_ExportGrid_DATA.CacheItem)
				End If

				_fields.AssetPreCheckInItem_ExportGrid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.Enabled

				' Add custom columns to the table before refreshing the control'
				Dim table As Data.DataTable = AssetPreCheckInItem_ExportGrid_DATA.CacheItem.Data

				' IsValid'
				table.Columns.Add(New Data.DataColumn(Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' IsDeleted'
				table.Columns.Add(New Data.DataColumn(Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				' HasChanged'
				table.Columns.Add(New Data.DataColumn(Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				' ErrorFlag'
				table.Columns.Add(New Data.DataColumn(Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				' ErrorText'
				table.Columns.Add(New Data.DataColumn(Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' Merges this grid's own ErrorData. Error rows from the main grid are never copied
				' here.
				If _fields.AssetPreCheckInItem_ExportGrid.ErrorData Is Nothing = False Then

					Dim unableToInsertErrorList As New List(Of String)

					' Copy any errors from the existing grid to the new grid'
					For Each dr As Data.DataRow In _fields.AssetPreCheckInItem_ExportGrid.ErrorData.Rows

						' HACK according to research [http://support.telerik.com/support/Kb/Article/Default.aspx?ArticleId=1704]'
						Dim id As Integer? = dr.Field(Of Integer?)(Fields.AssetPreCheckInItem_ExportGrid_Columns.AssetPreCheckInItemID.ColumnName)
						If id.HasValue = True Then

							' Must copy by PK'
							Dim drs = (From row As Data.DataRow In table.Rows Where row.Field(Of Integer?)(Fields.AssetPreCheckInItem_ExportGrid_Columns.AssetPreCheckInItemID.ColumnName) = id Select row)
							If drs.Any = False Then
								Dim errorText As String = dr.Field(Of String)(Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Uses the same entry format as the main grid: the ID, a newline,
								' the error text from its first asterisk onward, and a newline.
								unableToInsertErrorList.Add(Fields.AssetPreCheckInItem_ExportGrid_Columns.AssetPreCheckInItemID.ColumnName & ": " & id.Value.ToString & ControlChars.NewLine & (errorText.Substring(errorText.IndexOf("*"c)) & ControlChars.NewLine) & "")
							Else
								' Overwrites the first fetched row with the same ID using the old
								' error row's values.
								table.Rows(table.Rows.IndexOf(drs(0))).ItemArray = dr.ItemArray
							End If
						Else

							' Must insert new record at the start of the table'
							Dim d As Data.DataRow = table.NewRow
							d.ItemArray = dr.ItemArray
							' Unsaved error rows go to the top of the table, so several of them
							' end up in reverse order.
							table.Rows.InsertAt(d, 0)
						End If
					Next

					' If there are records that could not be brought over to the new grid data table, list them for the user'
					If unableToInsertErrorList.Count > 0 Then
						Dim msg As String = "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.NewLine & ControlChars.NewLine & "Rows affected:" & ControlChars.NewLine & ControlChars.NewLine & String.Join(ControlChars.NewLine, unableToInsertErrorList.ToArray)
						WinForms.Helpers.MessageBoxHelper.ShowOK(msg, False)
					End If

					' Decides the error button's visibility for this grid by the same count
					' comparison as the main grid.
					If _fields.AssetPreCheckInItem_ExportGrid.ErrorData.Rows.Count > unableToInsertErrorList.Count Then
						' Some rows have been reprocessed and the related error has been cleared'
						Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
					Else
						Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Invisible
					End If
					' The grid is marked dirty whenever error data existed before this refresh.
					_fields.AssetPreCheckInItem_ExportGrid.IsDirty = True
				Else
					' There is no error information'
					Fields.AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Invisible
					_fields.AssetPreCheckInItem_ExportGrid.IsDirty = False
				End If

				' Cleared before binding so that the errors are merged only once.
				_fields.AssetPreCheckInItem_ExportGrid.ErrorData = Nothing

				' Refresh the grid with the data'
				_fields.AssetPreCheckInItem_ExportGrid.RefreshGrid(table)

				_fields.AssetPreCheckInItem_ExportGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As Structures.ScreenDataException
                ' Records the data layer failure's details on the Configuration.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
			Finally
				' Any abort flag set on the Configuration closes the screen through
				' ScreenCriticalError.
				If _cfg.IsAbortAndClose = True Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Reloads every lookup list on the filter panel and, on first use, clears all filters and
		''' applies spawn parameters. It has no Catch, so a ScreenDataException from a failed lookup
		''' reaches the caller.
		''' </summary>
		Public Sub RefreshMainFilters()

			Dim _fields As Fields = _cfg.Fields

			' Set before the Try, and cleared in the Finally block, so events stay suppressed
			' while controls are cleared and rebound even if a lookup fetch throws partway
			' through.
			WinForms.Settings.WFSV.IsSuppressEvents = True
			Try

			' Filters are cleared only before the screen is initialised; later calls keep the
			' user's choices while the lists are rebound.
			If _cfg.IsInitialised = False Then
				_fields.AssetSerialNoFilterTextBox.Value = Nothing
				_fields.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValue = Nothing
				_fields.AddedFromDateFilterDatePicker.Value = Nothing
				_fields.AddedToDateFilterDatePicker.Value = Nothing
				_fields.AddedByUIDFilterComboBox.SelectedValue = Nothing
				_fields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
				_fields.TrackingCodeFilterTextBox.Value = Nothing
				_fields.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
				_fields.CheckedInFromDateFilterDatePicker.Value = Nothing
				_fields.CheckedInToDateFilterDatePicker.Value = Nothing
				_fields.CheckedInByUIDFilterComboBox.SelectedValue = Nothing
				_fields.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				_fields.AssetModelIDFilterComboBox.SelectedValue = Nothing
			End If

			' Always catch the latest data
			FILTER_PANEL_DATA.FilterAssetPreCheckInStatusID_CACHEITEM = _
                GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInStatus.Get()

			' Each lookup follows the same pattern: fetch, throw on failure, then bind the combo
			' box to its ID column (value) and name column (display).
			If FILTER_PANEL_DATA.FilterAssetPreCheckInStatusID_CACHEITEM.Success = False Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.FilterAssetPreCheckInStatusID_CACHEITEM)
			End If

			_fields.FilterAssetPreCheckInStatusIDFilterComboBox.Initialize( _
				FILTER_PANEL_DATA.FilterAssetPreCheckInStatusID_CACHEITEM.Data _
				, DAL.Silos.AssetPreCheckInStatus.Fields.ASSETPRECHECKINSTATUSID _
				, DAL.Silos.AssetPreCheckInStatus.Fields.ASSETPRECHECKINSTATUSNAME _
				)

			' Spawn parameters are applied only on the first call, and only when the screen was
			' opened with spawn values. The status value is set after Initialize, so the list it
			' is picked from is already bound.
			If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = True Then
				_fields.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterAssetPreCheckInStatusID
			End If

			' Added From and Added To use the same condition as the status filter, so all three
			' are applied together or not at all.
			If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = True Then
				_fields.AddedFromDateFilterDatePicker.Value = _cfg.SpawnParameters.AddedFromDate
			End If

			If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = True Then
				_fields.AddedToDateFilterDatePicker.Value = _cfg.SpawnParameters.AddedToDate
			End If

			' Always catch the latest data
			FILTER_PANEL_DATA.AddedByUID_CACHEITEM = _
                GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.Get(True, Nothing, True, False)

			If FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Success = False Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AddedByUID_CACHEITEM)
			End If

			_fields.AddedByUIDFilterComboBox.Initialize( _
				FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Data _
				, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID _
				, DAL.Silos.DBUser_SimpleList.Fields.USERDISPLAYNAME _
				)

			' Always catch the latest data
			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = _
                GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)

			If FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success = False Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
			End If

			_fields.ConsignmentClientIDFilterComboBox.Initialize( _
				FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data _
				, DAL.Silos.Client_SimpleList.Fields.CLIENTID _
				, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME _
				)

			' Always catch the latest data
			FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = _
                GALROREN.Common.Helpers.APSV.DataLayer.ReturnReason.Get(False)

			If FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success = False Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM)
			End If

			_fields.ReturnReasonIDFilterComboBox.Initialize( _
				FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data _
				, DAL.Silos.ReturnReason.Fields.RETURNREASONID _
				, DAL.Silos.ReturnReason.Fields.RETURNREASONNAME _
				)

			' Always catch the latest data
			FILTER_PANEL_DATA.CheckedInByUID_CACHEITEM = _
                GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.Get(True, Nothing, False, True)

			If FILTER_PANEL_DATA.CheckedInByUID_CACHEITEM.Success = False Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.CheckedInByUID_CACHEITEM)
			End If

			_fields.CheckedInByUIDFilterComboBox.Initialize( _
				FILTER_PANEL_DATA.CheckedInByUID_CACHEITEM.Data _
				, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID _
				, DAL.Silos.DBUser_SimpleList.Fields.USERDISPLAYNAME _
				)

			' Always catch the latest data
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = _
                GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)

			If FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success = False Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
			End If

			_fields.AssetTypeIDFilterComboBox.Initialize( _
				FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data _
				, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID _
				, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME _
				)

			' Always catch the latest data
			FILTER_PANEL_DATA.AssetModelID_CACHEITEM = _
                GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, Nothing, False)

			If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = False Then
				Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
			End If

			_fields.AssetModelIDFilterComboBox.Initialize( _
				FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data _
				, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID _
				, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME _
				)

			Finally
				' Events are re-enabled here before the filter button's state is worked out below.
				WinForms.Settings.WFSV.IsSuppressEvents = False
			End Try

			' Filters_IsValid also sets the validation label when no filter is chosen, so each
			' filter refresh updates the label as well as the button.
			If _cfg.DataBinder.Filters_IsValid = True Then
				_fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
			Else
				_fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Invisible
			End If

			_fields = Nothing

		End Sub

		''' <summary>
		''' Rejects any filled-in date that falls outside its picker's MinValue to MaxValue range,
		''' then requires at least one filter. An empty date is never out of range.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			Dim _fields As Fields = _cfg.Fields
			' An out-of-range date returns False before Filters_IsSelected runs, so the validation
			' label is neither cleared nor set in that case.
			If _fields.AddedFromDateFilterDatePicker.Value.HasValue = True AndAlso _fields.AddedFromDateFilterDatePicker.Value < _fields.AddedFromDateFilterDatePicker.MinValue Then
				Return False
			End If
			If _fields.AddedFromDateFilterDatePicker.Value.HasValue = True AndAlso _fields.AddedFromDateFilterDatePicker.Value > _fields.AddedFromDateFilterDatePicker.MaxValue Then
				Return False
			End If
			If _fields.AddedToDateFilterDatePicker.Value.HasValue = True AndAlso _fields.AddedToDateFilterDatePicker.Value < _fields.AddedToDateFilterDatePicker.MinValue Then
				Return False
			End If
			If _fields.AddedToDateFilterDatePicker.Value.HasValue = True AndAlso _fields.AddedToDateFilterDatePicker.Value > _fields.AddedToDateFilterDatePicker.MaxValue Then
				Return False
			End If
			If _fields.CheckedInFromDateFilterDatePicker.Value.HasValue = True AndAlso _fields.CheckedInFromDateFilterDatePicker.Value < _fields.CheckedInFromDateFilterDatePicker.MinValue Then
				Return False
			End If
			If _fields.CheckedInFromDateFilterDatePicker.Value.HasValue = True AndAlso _fields.CheckedInFromDateFilterDatePicker.Value > _fields.CheckedInFromDateFilterDatePicker.MaxValue Then
				Return False
			End If
			If _fields.CheckedInToDateFilterDatePicker.Value.HasValue = True AndAlso _fields.CheckedInToDateFilterDatePicker.Value < _fields.CheckedInToDateFilterDatePicker.MinValue Then
				Return False
			End If
			If _fields.CheckedInToDateFilterDatePicker.Value.HasValue = True AndAlso _fields.CheckedInToDateFilterDatePicker.Value > _fields.CheckedInToDateFilterDatePicker.MaxValue Then
				Return False
			End If
			' Reached only when all four dates are empty or in range; the result and the label
			' update both come from Filters_IsSelected.
			If Filters_IsSelected() = False Then
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Returns True as soon as any one of the thirteen filters has a value, checked in a fixed
		''' order. Empty text boxes and combo boxes count as unset.
		''' </summary>
		Public Function Filters_IsSelected() As Boolean
			Dim _fields As Fields = _cfg.Fields
			' The label is cleared first so that a leftover message disappears whenever any filter
			' is set.
			_fields.Filter_ValidationLabel.Caption = ""
			' The text filters count as set whenever their Value is not Nothing; the other filters
			' are tested with HasValue.
			If Not _fields.AssetSerialNoFilterTextBox.Value Is Nothing Then
				Return True
			ElseIf _fields.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValue.HasValue Then
				Return True
			ElseIf _fields.AddedFromDateFilterDatePicker.Value.HasValue Then
				Return True
			ElseIf _fields.AddedToDateFilterDatePicker.Value.HasValue Then
				Return True
			ElseIf _fields.AddedByUIDFilterComboBox.SelectedValue.HasValue Then
				Return True
			ElseIf _fields.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
				Return True
			ElseIf Not _fields.TrackingCodeFilterTextBox.Value Is Nothing Then
				Return True
			ElseIf _fields.ReturnReasonIDFilterComboBox.SelectedValue.HasValue Then
				Return True
			ElseIf _fields.CheckedInFromDateFilterDatePicker.Value.HasValue Then
				Return True
			ElseIf _fields.CheckedInToDateFilterDatePicker.Value.HasValue Then
				Return True
			ElseIf _fields.CheckedInByUIDFilterComboBox.SelectedValue.HasValue Then
				Return True
			ElseIf _fields.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
				Return True
			ElseIf _fields.AssetModelIDFilterComboBox.SelectedValue.HasValue Then
				Return True
			Else
				' Reached only when every filter is empty; this is the only place where the method
				' writes a message to the label.
				_fields.Filter_ValidationLabel.Caption = "Please select at least one filter"
				Return False
			End If
		End Function

	End Class

End Namespace
