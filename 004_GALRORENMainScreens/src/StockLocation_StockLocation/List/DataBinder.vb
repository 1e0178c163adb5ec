' Binds a stock-location list screen to its data: it loads grid rows from the data layer using the
' filter panel values, fills and checks the filters, builds an Excel report from the same filters,
' and saves deleted and changed grid rows. Every method reaches its controls through the shared
' Configuration's Fields. Grid_Save and Refresh_Grid work together through Grid.ErrorData: a save
' copies failed rows there, and the next refresh merges them back over the fresh data before
' clearing it. A failure while loading grid data aborts and closes the screen.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_StockLocation.List

    Public Class DataBinder

#Region " Members "

        ''' <summary>
        ''' Screen configuration that supplies Fields, the initialisation and spawn state, and the
        ''' abort-and-close state. It is set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Starts False, and nothing in this class changes it afterwards.
        ''' </summary>
        Public Property IsDirty As Boolean

        Public Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration
        End Sub

#End Region

#Region " Methods "

#Region " Grid Methods "

        ''' <summary>
        ''' Fetches rows with the current filter values, passing False as the fourth argument. It
        ''' then adds the tracking columns, merges any pending error rows, and hands the table to
        ''' the grid.
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim f As Fields = _cfg.Fields
            Try
                'get grid data
                Grid_DATA.CacheItem = APSV.DataLayer.StockLocation_StockLocationList.Get(
                     f.IsActiveFilterCheckBox.IsChecked, f.LocationIDFilterComboBox.SelectedValue, f.StockLocationNameFilterTextBox.Value, False, f.LastStocktakeDateFromFilterDatePicker.Value, f.LastStocktakeDateToFilterDatePicker.Value)
                ' A failed fetch becomes a ScreenDataException, so the catch below aborts and
                ' closes the screen instead of showing partial data.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                'grid column resets
                f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
                Dim tbl As DataTable = Grid_DATA.CacheItem.Data
                ' These tracking columns exist only on the screen side. With their defaults, each
                ' fetched row starts valid, not deleted, unchanged and without error, and
                ' Grid_Save filters and flags rows through them.
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'clear grid data if error parent key no longer exists
                If f.Grid.ErrorData IsNot Nothing Then
                    Dim rowIdList As New List(Of String)
                    For Each errorTableRow As DataRow In f.Grid.ErrorData.Rows
                        ' An error row that has a StockLocationID is matched to the fresh row with
                        ' the same ID. An error row without one has no fresh counterpart, so it is
                        ' inserted at the top instead.
                        Dim StockLocationID As Integer? = errorTableRow.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName)
                        If StockLocationID.HasValue Then
                            Dim tblRows As IEnumerable(Of DataRow) = tbl.Rows.Cast(Of Object).Select(Function(row) CType(row, DataRow)).Where(
                                Function(row)
                                    Return row.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName) = StockLocationID
                                End Function).Select(Function(row) row)
                            If Not tblRows.Any Then
                                Dim errorText As String = errorTableRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' No fresh row carries this ID, so the ID and the part of the
                                ' error text from the first asterisk onward are queued for the
                                ' message below.
                                rowIdList.Add($"{Fields.Grid_Columns.StockLocationID.ColumnName}: {StockLocationID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                            Else
                                ' The whole fresh row is overwritten with the error row's values,
                                ' so the user's unsaved edits, error flag and error text reappear
                                ' on the grid.
                                tbl.Rows(tbl.Rows.IndexOf(tblRows(0))).ItemArray = errorTableRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = tbl.NewRow()
                            newRow.ItemArray = errorTableRow.ItemArray
                            ' Inserting at index 0 puts rows without an ID above all fetched rows.
                            tbl.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If rowIdList.Count > 0 Then
                        ' Shown once, listing every error row whose ID was missing from the
                        ' refreshed data.
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowIdList.ToArray)}", False)
                    End If

                    'turn off the error buttons when parent key(s) no longer exists to prevent user's from clicking on them and being disappointed when nothing happens.
                    If f.Grid.ErrorData.Rows.Count > rowIdList.Count Then
                        ' For example, with 3 error rows of which 1 is missing, 3 > 1 keeps the
                        ' error button editable. If all 3 are missing, 3 > 3 is false and the
                        ' button is hidden.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If

                    ' While error rows are on the grid, inserting is blocked and the grid is
                    ' marked dirty, so the next Grid_Save submits those rows again.
                    f.Grid.IsInsertable = False
                    f.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    f.Grid.IsInsertable = True
                    f.Grid.IsDirty = False
                End If
                ' Cleared after merging so the same errors are applied to the grid only once.
                f.Grid.ErrorData = Nothing

                'refresh grid
                f.Grid.RefreshGrid(tbl, Nothing)
                ' Applied after the refresh so that the runtime Edit permission and the
                ' error-button permission set above take effect.
                f.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch; ScreenCriticalError is called only when an abort was
                ' recorded.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Filter Panel Methods "

        ''' <summary>
        ''' Fills the filter panel. Event suppression stops control changes from firing handlers
        ''' while values are set, and the Finally turns events back on even if the location fetch
        ''' throws. Clearing and defaulting happen only before the screen is initialised, while the
        ''' location list reloads on every call.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim f As Fields = _cfg.Fields

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
            If Not _cfg.IsInitialised Then
                f.LocationIDFilterComboBox.SelectedValue = Nothing
                f.StockLocationNameFilterTextBox.Value = Nothing
                f.LastStocktakeDateFromFilterDatePicker.Value = Nothing
                f.LastStocktakeDateToFilterDatePicker.Value = Nothing
                f.IsActiveFilterCheckBox.IsChecked = False
            End If

            'LocationIDFilterComboBox
            FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
            ' A failed location fetch throws here; this method does not catch it.
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            f.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LOCATIONID, Common.DAL.Silos.Location.Fields.LOCATIONNAME)
            If Not _cfg.IsInitialised Then
                'auto-filled from spawned
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' A screen spawned with a call value keeps what the spawn supplied; otherwise
                    ' the last remembered location is restored.
                    f.LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                End If
                'set autopopulate cache to most recent
                FilterAutoPopulateHelper.LocationID = f.LocationIDFilterComboBox.SelectedValue
            End If

            'auto-filled from program logic
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                ' Active-only is the default only on a first load that was not spawned.
                f.IsActiveFilterCheckBox.IsChecked = True
            End If

            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Checked after events are back on, so the filter button is shown only when the filled
            ' values pass Filters_IsValid.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

            f = Nothing
        End Sub


        ''' <summary>
        ''' A location must be selected. Each date is optional, but when set it must lie within its
        ''' own picker's MinValue and MaxValue. For example, no location gives False whatever the
        ''' dates are, while a selected location with both dates blank gives True.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields

            'LocationID
            If Not f.LocationIDFilterComboBox.SelectedValue.HasValue Then Return False

            'LastStocktakeDateFromFilterDatePicker
            'minimum
            If f.LastStocktakeDateFromFilterDatePicker.Value.HasValue AndAlso f.LastStocktakeDateFromFilterDatePicker.Value < f.LastStocktakeDateFromFilterDatePicker.MinValue Then Return False
            'maximum
            If f.LastStocktakeDateFromFilterDatePicker.Value.HasValue AndAlso f.LastStocktakeDateFromFilterDatePicker.Value > f.LastStocktakeDateFromFilterDatePicker.MaxValue Then Return False
            'LastStocktakeDateToFilterDatePicker
            'minimum
            If f.LastStocktakeDateToFilterDatePicker.Value.HasValue AndAlso f.LastStocktakeDateToFilterDatePicker.Value < f.LastStocktakeDateToFilterDatePicker.MinValue Then Return False
            'maximum
            If f.LastStocktakeDateToFilterDatePicker.Value.HasValue AndAlso f.LastStocktakeDateToFilterDatePicker.Value > f.LastStocktakeDateToFilterDatePicker.MaxValue Then Return False

            Return True
        End Function

#End Region

#Region " Report Tab Methods "

        Public Sub ReportTab_BindReport()
            Dim f As Fields = _cfg.Fields

            Try
                ' Uses the same filters as the grid fetch, but in a different argument order with
                ' IsActive last.
                f.Report_TabReport = New Common.Reports.StockLocation_StockLocation.Excel.Report(f.LocationIDFilterComboBox.SelectedValue, f.StockLocationNameFilterTextBox.Value, f.LastStocktakeDateFromFilterDatePicker.Value, f.LastStocktakeDateToFilterDatePicker.Value, f.IsActiveFilterCheckBox.IsChecked)
            Catch ex As CacheItemException
                ' On a data failure the report is cleared and the user sees the message, and the
                ' screen stays open.
                f.Report_TabReport = Nothing
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
            End Try

            f = Nothing
        End Sub

#End Region

#Region " Grid Save Methods "

        ''' <summary>
        ''' Returns the previous IsSuccess without calling the data layer when nothing is dirty.
        ''' Otherwise it deletes flagged rows first, then saves changed rows that are not deleted.
        ''' Each failure is marked on its row and copied into ErrorData for Refresh_Grid to merge
        ''' back.
        ''' </summary>
        Public Function Grid_Save() As Boolean
            Dim f As Fields = _cfg.Fields

            If Not f.Grid.IsDirty Then Return f.Grid.IsSuccess

            f.Grid.ResetCounts()

            'deletes grid
            For Each row As DataRow In f.Grid.Data.AsEnumerable.Where(Function(deletedRow) deletedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(deletedRow) deletedRow)
                Dim deleteResult As Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation.Delete(row.Field(Of Integer?)(Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID))
                If Not deleteResult.Success Then
                    ' Only non-validation failures are logged; validation failures only reach the
                    ' user through the row's error text.
                    If deleteResult.IsNotValidation Then MainForm.LogScreenProcResultError(deleteResult)
                    row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, deleteResult.UserErrorMessage())
                    row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    ' The first failure creates ErrorData as a schema-only clone of the grid data,
                    ' so later ImportRow calls match its columns.
                    If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                    f.Grid.ErrorData.ImportRow(row)

                    f.Grid.ErrorCount += 1
                Else
                    f.Grid.SuccessCount += 1
                End If
            Next

            'saves grid
            For Each row As DataRow In f.Grid.Data.AsEnumerable.Where(
                    Function(changedRow)
                        ' Rows marked deleted are excluded because the delete loop above has
                        ' already handled them.
                        Return changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) And Not changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                    End Function).Select(Function(changedRow) changedRow)
                ' A null IsActive or exclude-from-storage-invoicing value is saved as False
                ' through GetValueOrDefault.
                Dim saveResult As Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_StockLocation.Save(row.Field(Of Boolean?)(Common.DAL.Silos.StockLocation_StockLocationList.Fields.ISACTIVE).GetValueOrDefault, row.Field(Of Integer?)(Common.DAL.Silos.StockLocation_StockLocationList.Fields.LOCATIONID), row.Field(Of Integer?)(Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID), row.Field(Of String)(Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME), row.Field(Of Boolean?)(Common.DAL.Silos.StockLocation_StockLocationList.Fields.ISEXCLUDEFROMSTORAGEINVOICING).GetValueOrDefault)
                If Not saveResult.Success Then
                    If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)
                    row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveResult.UserErrorMessage())
                    row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                    f.Grid.ErrorData.ImportRow(row)

                    f.Grid.ErrorCount += 1
                Else
                    f.Grid.SuccessCount += 1
                End If
            Next

            Return f.Grid.IsSuccess
        End Function

#End Region

#End Region

    End Class

End Namespace
