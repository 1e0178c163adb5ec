' Loads pick-list rows into the screen's grid through a data-layer call filtered by the screen's
' filter controls, and prepares those filter controls. Refresh_Grid fetches the rows, adds state
' columns and merges any rows held in the grid's ErrorData back in before rebinding.
' RefreshMainFilters clears the filters on first use, loads the status, location and
' stock-location lists, then enables or hides the filter button through Filters_IsValid, which in
' turn calls Filters_IsSelected. Every method reaches its controls through the Configuration given
' to the constructor. Failures in Refresh_Grid become an abort-and-close on that configuration,
' followed by a critical-error call.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.Reporting
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Security

Namespace PickList.List
    Public Class DataBinder
        ''' <summary>
        ''' Every method reads its controls through _cfg.Fields, and RefreshMainFilters calls back
        ''' into Filters_IsValid through _cfg.DataBinder.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As GALROREN.Main.Screens.PickList.List.Configuration)
            _cfg = configuration
        End Sub

#Region "Public Methods"

        ''' <summary>
        ''' Rebuilds the grid from the current filter values. It fetches rows, adds state columns,
        ''' overlays or inserts pending error rows, clears ErrorData, rebinds, and then reapplies
        ''' permissions.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim _f = _cfg.Fields

            Try

                ' get the data data from the API
                Grid_DATA.CacheItem = APSV.DataLayer.PickList_List.Get _
                                                                   (_f.FromLocationIDFilterComboBox.SelectedValue, _
                                                                    _f.ToLocationIDFilterComboBox.SelectedValue, _
                                                                    _f.PickListRefFilterTextBox.Value, _
                                                                    _f.DateFromFilterDatePicker.Value, _
                                                                    _f.DateToFilterDatePicker.Value, _
                                                                    _f.FilterHandlingUnitStockLocationNameFilterTextBox.Value, _
                                                                    _f.FilterStockCageStockLocationNameFilterTextBox.Value, _
                                                                    _f.FromStockLocationIDFilterComboBox.SelectedValue, _
                                                                    _f.ToStockLocationIDFilterComboBox.SelectedValue, _
                                                                    _f.FilterPickListStatusIDFilterComboBox.SelectedValue, _
                                                                    _f.FilterDispatchPalletStockLocationNameFilterTextBox.Value, _
                                                                    _f.FilterDeliveryPalletStockLocationNameFilterTextBox.Value)

                ' if there was a problem then tell the user
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                ' The grid's runtime permission is set to Enabled here, but it only takes effect
                ' when ApplyPermissionType runs after the rebind.
                _f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Databind the grid
                Dim Data = Grid_DATA.CacheItem.Data
                ' These state columns are appended in a fixed order after the fetched columns.
                ' Copying an error row by ItemArray only lines up if ErrorData has the same column
                ' layout. Fetched rows default to valid, not deleted, unchanged, no error and
                ' empty error text.
                Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' Error rows from the grid's ErrorData are reapplied onto the fresh data so that
                ' pending errors survive a refresh.
                If _f.Grid.ErrorData IsNot Nothing Then
                    Dim errorKeys As New List(Of String)
                    For Each row As DataRow In _f.Grid.ErrorData.Rows
                        ' An error row with a PickListID is matched against the fetched rows by
                        ' that ID. An error row with no ID is inserted instead.
                        Dim PickListID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.PickListID.ColumnName)
                        If PickListID.HasValue Then
                            ' The query is deferred, so Any and Query(0) below each evaluate it
                            ' again over Data.Rows.
                            Dim Query = From row2 As DataRow In Data.Rows
                                        Where row2.Field(Of Integer?)(Fields.Grid_Columns.PickListID.ColumnName) = PickListID.Value
                                        Select row2
                            ' The row no longer exists in the fetched data, so it is reported
                            ' rather than shown. The text is the ID column name and ID, then the
                            ' error text from its first "*" onward. For ID 42 this gives "<column
                            ' name>: 42", a newline, then the "*…" text.
                            If Not Query.Any Then
                                Dim ErrorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errorKeys.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.PickListID.ColumnName, PickListID.Value, vbNewLine, ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbNewLine & "" _
                                                ))
                            Else
                                ' The fetched row keeps its position but takes every value from
                                ' the error row, including the error flag and error text.
                                Dim updateRow = Query(0)
                                Dim updateRowIndex = Data.Rows.IndexOf(updateRow)
                                Data.Rows(updateRowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' Each row without an ID goes in at index 0. Several such rows
                            ' therefore end up in reverse order of ErrorData, ahead of all fetched
                            ' rows.
                            Dim newRow = Data.NewRow
                            newRow.ItemArray = row.ItemArray
                            Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    ' Unmatched rows are listed in one message box after the loop, not one box per
                    ' row.
                    If errorKeys.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorKeys.ToArray)))
                    End If
                    ' The error button becomes read-only when at least one error row was placed on
                    ' the grid, and is hidden otherwise. For example, 3 error rows with 1
                    ' unmatched gives 3 > 1, so it is read-only; 2 rows with both unmatched gives
                    ' 2 = 2, so it is hidden.
                    If _f.Grid.ErrorData.Rows.Count > errorKeys.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    ' The grid is flagged dirty whenever ErrorData was present, even if none of
                    ' its rows could be placed.
                    _f.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    _f.Grid.IsDirty = False

                End If
                ' ErrorData is cleared so that the next refresh does not apply the same errors
                ' again.
                _f.Grid.ErrorData = Nothing


                _f.Grid.RefreshGrid(Data)


                _f.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter and user messages on to the
                ' configuration. Any other exception passes only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally check runs after either catch. The critical-error handler is called
                ' whenever the configuration is flagged to abort, whichever path set that flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Prepares the filter panel. Exceptions from the data calls are not caught here, so they
        ''' reach the caller after events are switched back on.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim _f = _cfg.Fields

            ' Events are suppressed so that clearing values and initialising combos do not fire
            ' change handlers. The Finally always switches them back on.
            Settings.WFSV.IsSuppressEvents = True
            Try

            ' Only before the screen is initialised are all twelve filters cleared; later calls
            ' keep what the user chose.
            If Not _cfg.IsInitialised Then
                _f.FilterPickListStatusIDFilterComboBox.SelectedValue = Nothing
                _f.PickListRefFilterTextBox.Value = Nothing
                _f.FromLocationIDFilterComboBox.SelectedValue = Nothing
                _f.FromStockLocationIDFilterComboBox.SelectedValue = Nothing
                _f.ToLocationIDFilterComboBox.SelectedValue = Nothing
                _f.ToStockLocationIDFilterComboBox.SelectedValue = Nothing
                _f.FilterHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                _f.FilterStockCageStockLocationNameFilterTextBox.Value = Nothing
                _f.FilterDispatchPalletStockLocationNameFilterTextBox.Value = Nothing
                _f.FilterDeliveryPalletStockLocationNameFilterTextBox.Value = Nothing
                _f.DateFromFilterDatePicker.Value = Nothing
                _f.DateToFilterDatePicker.Value = Nothing
            End If

            FILTER_PANEL_DATA.FilterPickListStatusID_CACHEITEM = APSV.DataLayer.PickListStatus.Get()
            If Not FILTER_PANEL_DATA.FilterPickListStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterPickListStatusID_CACHEITEM, False, False)
            _f.FilterPickListStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterPickListStatusID_CACHEITEM.Data, PickListStatus.Fields.PICKLISTSTATUSID, PickListStatus.Fields.PICKLISTSTATUSNAME)
            ' The status combo gets -1 only on first use, and only when the screen was not spawned
            ' with a call value.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then _f.FilterPickListStatusIDFilterComboBox.SelectedValue = -1
            ' From and To locations are fetched separately, each with a Nothing argument, so each
            ' combo has its own cache item.
            FILTER_PANEL_DATA.FromLocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
            If Not FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FromLocationID_CACHEITEM, False, False)

            _f.FromLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

            FILTER_PANEL_DATA.ToLocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
            If Not FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ToLocationID_CACHEITEM, False, False)

            _f.ToLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

            ' The location combos are initialised first because their selection decides this
            ' branch. The From stock-location list is loaded only for a chosen From location.
            ' Otherwise it is cleared and made read-only.
            If _f.FromLocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, _f.FromLocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM, False, False)
                _f.FromStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM.Data, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                _f.FromStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            Else
                _f.FromStockLocationIDFilterComboBox.SelectedValue = Nothing
                _f.FromStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If

            ' Same dependency for the To side: the stock-location list depends on the To location.
            If _f.ToLocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, _f.ToLocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM, False, False)
                _f.ToStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM.Data, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                _f.ToStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            Else
                _f.ToStockLocationIDFilterComboBox.SelectedValue = Nothing
                _f.ToStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If

            Finally
                Settings.WFSV.IsSuppressEvents = False
            End Try

            ' This runs after events are restored. The filter button is shown only while the dates
            ' are in range and at least one filter is set.
            If _cfg.DataBinder.Filters_IsValid Then
                _f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            _f = Nothing

        End Sub

        ''' <summary>
        ''' Returns False if either date lies outside its picker's MinValue to MaxValue range, then
        ''' defers to Filters_IsSelected.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            Dim _f = _cfg.Fields

            If _f.DateFromFilterDatePicker.Value IsNot Nothing AndAlso _f.DateFromFilterDatePicker.Value < _f.DateFromFilterDatePicker.MinValue Then Return False
            If _f.DateFromFilterDatePicker.Value IsNot Nothing AndAlso _f.DateFromFilterDatePicker.Value > _f.DateFromFilterDatePicker.MaxValue Then Return False
            If _f.DateToFilterDatePicker.Value IsNot Nothing AndAlso _f.DateToFilterDatePicker.Value < _f.DateToFilterDatePicker.MinValue Then Return False
            If _f.DateToFilterDatePicker.Value IsNot Nothing AndAlso _f.DateToFilterDatePicker.Value > _f.DateToFilterDatePicker.MaxValue Then Return False

            ' Filters_IsSelected is reached only when the dates are in range. So when a date
            ' fails, the validation label is left untouched.
            If Not Filters_IsSelected() Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Clears the validation label first so a stale message disappears. It returns True at the
        ''' first non-empty filter, and sets the message only when all twelve filters are empty.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            Dim _f = _cfg.Fields
            _f.Filter_ValidationLabel.Caption = ""
            If _f.FilterPickListStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If _f.PickListRefFilterTextBox.Value IsNot Nothing Then Return True
            If _f.FromLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If _f.FromStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If _f.ToLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If _f.ToStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If _f.FilterHandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
            If _f.FilterStockCageStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
            If _f.FilterDispatchPalletStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
            If _f.FilterDeliveryPalletStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
            If _f.DateFromFilterDatePicker.Value IsNot Nothing Then Return True
            If _f.DateToFilterDatePicker.Value IsNot Nothing Then Return True
            _f.Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False
        End Function

#End Region

    End Class
End Namespace
