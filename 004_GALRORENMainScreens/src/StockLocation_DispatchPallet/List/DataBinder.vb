' Backs the dispatch pallet stock location list screen: it loads the filter combo boxes, checks
' that at least one filter is set, and fills the grid from the data layer using the current filter
' values. RefreshMainFilters fills the filter lists with event suppression on, applies default
' selections only before the configuration reports the screen as initialised, and finally sets the
' filter button from Filters_IsValid. Refresh_Grid fetches rows into Grid_DATA, adds status
' columns, merges rows held in Grid.ErrorData back in by ID, and then binds the table. State is
' shared through _cfg.Fields and the Grid_DATA and FILTER_PANEL_DATA cache items.
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Controls.Grid_v02
Imports GALROREN.Main.Screens.StockLocation_DispatchPallet.List.Fields.Grid_Columns
Imports Telerik.WinControls.Data
Namespace StockLocation_DispatchPallet.List
    ''' <summary>
    ''' Holds no data of its own beyond the configuration; every method reads and writes controls
    ''' through _cfg.Fields.
    ''' </summary>
    Public Class DataBinder
        ''' <summary>
        ''' Screen configuration supplying the field controls, the initialised and abort flags,
        ''' spawn parameters and this binder's own DataBinder reference.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Reloads the grid from the current filter values and replays any rows kept from a failed
        ''' save; any failure ends in SetAbortAndClose and the main form's critical error handler.
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim screenFields As Fields = _cfg.Fields

            Try
                ' The fifth argument is always passed as Nothing; the others come from the filter
                ' controls in a fixed positional order that must match the data layer's parameter
                ' list.
                Grid_DATA.CacheItem = APSV.DataLayer.StockLocation_DispatchPalletList.Get(
                    CStr(screenFields.DispatchPalletStockLocationNameFilterTextBox.Value),
                    screenFields.LocationIDFilterComboBox.SelectedValue,
                    screenFields.DispatchOrderIDFilterComboBox.SelectedValue,
                    screenFields.DispatchLoadIDFilterComboBox.SelectedValue,
                    Nothing,
                    screenFields.StockLocationStockLocationIDFilterComboBox.SelectedValue,
                    screenFields.FilterStockLocationStatusIDFilterComboBox.SelectedValue)
                ' A failed fetch becomes a ScreenDataException, caught below so the screen aborts
                ' instead of binding a failed result.
                If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                'Set Grid Control Permissions
                screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                'Prepare data table
                Dim dt As DataTable = Grid_DATA.CacheItem.Data
                ' These status columns are added after the fetch, so existing rows take the
                ' defaults: valid, not deleted, unchanged, no error. The ItemArray copies from
                ' ErrorData rows below depend on this table having the same column order as those
                ' rows.
                dt.Columns.Add(New DataColumn(COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'For errored data table rows, update the original grid datasource rows that match by Primary Key ID (remove row if not found)
                If screenFields.Grid.ErrorData IsNot Nothing Then
                    ' Gathers one message for each errored row whose ID is no longer in the fresh
                    ' data.
                    Dim rowsNotPresent As New List(Of String)
                    For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
                        ' Rows with no ID have nothing to match against, so they are added as new
                        ' rows instead.
                        Dim dispatchPalletStockLocationIDErrorField As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.DispatchPalletStockLocationID.ColumnName)
                        If dispatchPalletStockLocationIDErrorField IsNot Nothing Then
                            Dim dispatchPalletStockLocationIDMatchingRows = From row As DataRow In dt.Rows
                                                                            Where row.Field(Of Integer?)(Fields.Grid_Columns.DispatchPalletStockLocationID.ColumnName) = dispatchPalletStockLocationIDErrorField
                                                                            Select row
                            ' With no match, the row cannot be shown. The message keeps the error
                            ' text from its first '*' onward, giving for example "<ID column>:
                            ' 42", a line break, then the starred text.
                            If Not dispatchPalletStockLocationIDMatchingRows.Any Then
                                Dim errorText As String = errorRow.Field(Of String)(COLUMN_ERRORTEXT.ColumnName)
                                rowsNotPresent.Add($"{Fields.Grid_Columns.DispatchPalletStockLocationID.ColumnName}: {dispatchPalletStockLocationIDErrorField}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                            Else
                                ' Overwrites every value of the first matching fetched row with
                                ' the errored row, so the user's edits and error flags reappear in
                                ' place of the server copy.
                                dt.Rows(dt.Rows.IndexOf(dispatchPalletStockLocationIDMatchingRows(0))).ItemArray = errorRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = dt.NewRow()
                            newRow.ItemArray = errorRow.ItemArray
                            ' Inserting at index 0 puts unsaved rows at the top of the grid.
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    'Display a message about any errored rows that could not be displayed due to missing from the current grid refresh (user error or updated by another user)
                    If rowsNotPresent.Count > 0 Then
                        Dim msg As String = $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowsNotPresent.ToArray)}"
                        MessageBoxHelper.ShowOK(msg)
                    End If
                    'Set error button visibility
                    If screenFields.Grid.ErrorData.Rows.Count > rowsNotPresent.Count Then
                        COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    Else
                        COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' The grid now holds replayed, unsaved changes, so it is marked dirty; on a
                    ' plain refresh it is marked clean.
                    screenFields.Grid.IsDirty = True
                Else
                    'Set error button visibility
                    COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    screenFields.Grid.IsDirty = False
                End If

                'Reset ErrorTable for future use
                screenFields.Grid.ErrorData = Nothing

                'Link data sources
                screenFields.Grid.RefreshGrid(dt, Nothing)

                'Apply control permission sets (e.g, editable flags based on parent/child rows)
                screenFields.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' Passes the exception's parameter text and user message on to the abort handling.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs on every exit path, so an abort set by either catch triggers the main
                ' form's critical error handling.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Fills the filter combo boxes; a failed load throws ScreenDataException, which is not
        ''' caught here and goes to the caller.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim screenFields As Fields = _cfg.Fields
            ' Set before any control value changes and reset in Finally, so it is cleared even
            ' when a load throws.
            WFSV.IsSuppressEvents = True
            Try
            ' Clears the filters only on the first pass; later calls keep whatever the user has
            ' selected.
            If _cfg.IsInitialised = False Then
                'Initialise filters to default value ONLY during global screen initialisation
                screenFields.DispatchPalletStockLocationNameFilterTextBox.Value = Nothing
                screenFields.LocationIDFilterComboBox.SelectedValue = Nothing
                screenFields.StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                screenFields.DispatchLoadIDFilterComboBox.SelectedValue = Nothing
                screenFields.DispatchOrderIDFilterComboBox.SelectedValue = Nothing
                screenFields.FilterStockLocationStatusIDFilterComboBox.SelectedValue = Nothing
            End If
            'Main filter initialise

            FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            screenFields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)
            ' On first load without a spawn value, the remembered location is restored; the
            ' current selection, spawned or restored, is then stored back for later screens.
            If _cfg.IsInitialised = False Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    screenFields.LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                End If
                FilterAutoPopulateHelper.LocationID = screenFields.LocationIDFilterComboBox.SelectedValue
            End If

            FILTER_PANEL_DATA.DispatchLoadID_CACHEITEM = APSV.DataLayer.DispatchLoad_SimpleList.Get(True)
            If Not FILTER_PANEL_DATA.DispatchLoadID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchLoadID_CACHEITEM)
            screenFields.DispatchLoadIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchLoadID_CACHEITEM.Data, DispatchLoad_SimpleList.Fields.DISPATCHLOADID, DispatchLoad_SimpleList.Fields.DISPATCHLOADNOTEXT)

            FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM = APSV.DataLayer.DispatchOrder_SimpleList.Get(Nothing, False, Nothing)
            If Not FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM)
            screenFields.DispatchOrderIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM.Data, DispatchOrder_SimpleList.Fields.DISPATCHORDERID, DispatchOrder_SimpleList.Fields.DISPATCHORDERFULLNAME)

            FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM = APSV.DataLayer.StockLocationStatus.Get(False, False, True)
            If Not FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM)
            screenFields.FilterStockLocationStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.StockLocationStatus.Fields.STOCKLOCATIONSTATUSID, GALROREN.Common.DAL.Silos.StockLocationStatus.Fields.STOCKLOCATIONSTATUSNAME)
            If _cfg.IsInitialised = False Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The status filter defaults to -1 on a first load without a spawn value, so
                    ' Filters_IsSelected then returns True even when no other filter is set.
                    screenFields.FilterStockLocationStatusIDFilterComboBox.SelectedValue = -1
                End If
            End If

            ' The stock location list depends on the chosen location, so it is loaded and made
            ' editable only when a location is selected.
            If screenFields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, screenFields.LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)
                screenFields.StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                If _cfg.IsInitialised = False Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' A first load without a spawn value starts this filter at 0.
                        screenFields.StockLocationStockLocationIDFilterComboBox.SelectedValue = 0
                    End If
                End If
                screenFields.StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            Else
                ' With no location, the dependent filter is cleared and made read-only so that a
                ' stale stock location cannot be applied.
                screenFields.StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                screenFields.StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If

            'Check Filters valid and set button image
            Finally
                WFSV.IsSuppressEvents = False
            End Try
            ' Evaluated after suppression ends; the filter button is hidden until at least one
            ' filter is set.
            If _cfg.DataBinder.Filters_IsValid Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If
        End Sub

        ''' <summary>
        ''' Currently valid exactly when Filters_IsSelected is true; further checks would go before
        ''' the final Return.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            'Check all Filters are selected
            Dim screenFields = _cfg.Fields
            If Filters_IsSelected() = False Then Return False

            'All Filters are valid
            Return True
        End Function

        ''' <summary>
        ''' Returns True at the first filter that has a value. The validation label is cleared on
        ''' entry and given a prompt only when every filter is Nothing.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            With _cfg.Fields
                .Filter_ValidationLabel.Caption = ""
                'Return True if at least one filter is selected

                If .DispatchPalletStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True

                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

                If .StockLocationStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

                If .DispatchLoadIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

                If .DispatchOrderIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

                If .FilterStockLocationStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

                'If none of the single filters have a value, return False
                .Filter_ValidationLabel.Caption = "Please select at least one filter"
                ' Reached only when all six filters are Nothing.
                Return False
            End With
        End Function

    End Class

End Namespace
