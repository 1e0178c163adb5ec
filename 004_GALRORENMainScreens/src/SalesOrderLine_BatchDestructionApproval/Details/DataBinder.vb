' Loads the lookup lists and filter defaults for a batch destruction approval screen, fetches the
' matching sales order lines into the grid, and saves edited rows one at a time. All state goes
' through the shared Configuration held in _cfg: its Fields expose the controls, and its
' IsInitialised and SpawnParameters flags decide whether values are cleared, defaulted or seeded
' from the spawning call. RefreshMainFilters fills the filter panel and shows the filter button
' only when Filters_IsValid passes, and Refresh_Grid then queries with the current filter values.
' Grid_Save gathers failed rows into the grid's ErrorData, and the next Refresh_Grid merges those
' rows back into the fresh data so their errors stay visible, then clears ErrorData.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common

Namespace SalesOrderLine_BatchDestructionApproval.Details

    ''' <summary>
    ''' Holds no screen data of its own apart from IsDirty; every method reads and writes the
    ''' controls and cache items reached through the configuration passed to the constructor.
    ''' </summary>
    Public Class DataBinder
        ''' <summary>
        ''' The screen configuration shared with the rest of the screen; it provides Fields, the
        ''' initialisation and spawn state, the custom save method and the abort-and-close handling.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#Region "Refresh"
        ''' <summary>
        ''' On the first refresh, before the screen is initialised, it clears the client and both
        ''' import flags; on later refreshes it leaves them as they are. Either way it ends by
        ''' marking the binder clean.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields
                ' The suppress flag is raised while fields are assigned and lowered afterwards, so
                ' only the assignments made between the two lines are covered.
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .HasDestructionApprovalImport = False
                    .HasNoDestructionApprovalImport = False
                End If

                WFSV.IsSuppressEvents = False
                Me.IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

#Region "Grid"

        ''' <summary>
        ''' Queries the grid data with sixteen filter arguments taken from the filter panel, so
        ''' RefreshMainFilters must already have set the filter controls. Any failure ends in
        ''' SetAbortAndClose, and the Finally block then reports a critical screen error.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try

                    ' The argument order must match the data layer's Get signature exactly: the
                    ' values are positional, and several of them are nullable IDs that could be
                    ' swapped without a compile error.
                    Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_DestructionApprovalList.Get(
                        .AssetModelIDFilterComboBox.SelectedValue, CStr(.AssetSerialNoFilterTextBox.Value), .AssetStatusIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue,
                        .SalesOrderID, .ManufacturerIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .FilterAssetMatchTypeIDFilterComboBox.SelectedValue, CStr(.StockCageStockLocationNameFilterTextBox.Value),
                        .ServiceContractIDFilterComboBox.SelectedValue, .DestructionApprovedDateFilterDatePicker.Value, CStr(.HandlingUnitStockLocationNameFilterTextBox.Value), .OriginatorClientIDFilterComboBox.SelectedValue,
                        .CriticalFailureCategoryIDFilterComboBox.SelectedValue, .CompositeOwnerClientIDFilterComboBox.SelectedValue)

                    ' A failed cache item is turned into a ScreenDataException so the catch below
                    ' can pass its parameter text and user message to SetAbortAndClose.
                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                    Dim dt As DataTable = Grid_DATA.CacheItem.Data
                    ' Adds five bookkeeping columns so each fetched row starts out valid, not
                    ' deleted, unchanged, without an error flag and with empty error text.
                    ' Grid_Save filters rows on the changed and deleted flags and writes the error
                    ' flag and error text.
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData is present only when an earlier Grid_Save produced failed rows.
                    ' Those rows are laid over the fresh data so the user sees their own unsaved
                    ' values together with the error message.
                    If .Grid.ErrorData IsNot Nothing Then

                        'Add the error rows from the original data
                        Dim skippedErrorRows As New List(Of String)
                        For Each row As DataRow In .Grid.ErrorData.Rows
                            ' Rows that have a SalesOrderLineID are edits to existing lines. Rows
                            ' without one are new lines that were never saved, and they are
                            ' handled in the Else branch.
                            Dim errSalesOrderLineID = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
                            If errSalesOrderLineID.HasValue Then

                                ' Looks for the freshly fetched row with the same
                                ' SalesOrderLineID. If a fetched row's ID is null, the comparison
                                ' gives Nothing, so that row never matches.
                                Dim foundData = From data_row In dt.Rows
                                               Let currrow = CType(data_row, DataRow)
                                               Where currrow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = errSalesOrderLineID
                                               Select currrow

                                If foundData.Any Then
                                    ' Overwrites the whole fetched row with the error row's
                                    ' values, including its changed flag and error text. This
                                    ' relies on ErrorData having the same column layout as dt;
                                    ' that holds when ErrorData was cloned from the grid data in
                                    ' Grid_Save.
                                    dt.Rows(dt.Rows.IndexOf(foundData(0))).ItemArray = row.ItemArray
                                Else
                                    ' The line no longer comes back from the query, so its error
                                    ' cannot be shown on the grid. The ID and the error text from
                                    ' the first asterisk onward are kept for the message shown
                                    ' below.
                                    Dim errorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    skippedErrorRows.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {errSalesOrderLineID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")}")
                                End If
                            Else

                                ' New, never-saved rows are copied into a fresh row of dt and
                                ' inserted at the top of the grid, so failed additions appear
                                ' first.
                                Dim newDatabaseRow As DataRow = dt.NewRow
                                newDatabaseRow.ItemArray = row.ItemArray
                                dt.Rows.InsertAt(newDatabaseRow, 0)
                            End If
                        Next
                        If skippedErrorRows.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, skippedErrorRows.ToArray)}")
                        End If

                        ' The error button column stays visible, as read-only, only if at least
                        ' one error row made it onto the grid. For example, three error rows with
                        ' one skipped gives 3 > 1, so the column is shown; two error rows with
                        ' both skipped gives 2 > 2 false, so it is hidden.
                        If .Grid.ErrorData.Rows.Count > skippedErrorRows.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        ' Marks the grid dirty so that Grid_Save will try the restored error rows
                        ' again, since their changed flag came back with them.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .Grid.IsDirty = False
                    End If
                    ' ErrorData is cleared once it has been merged, so a later refresh does not
                    ' apply the same errors again; Grid_Save builds it afresh for each failed
                    ' save.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(dt)
                    ' Permissions are applied after RefreshGrid, so the error button column's
                    ' design permission set above takes effect on the newly bound data.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

#End Region

#Region "Filter Panel"

        ''' <summary>
        ''' On first load it clears every filter and then fills each lookup combo from the data
        ''' layer. Each combo's spawn value is applied only on first load and only after that
        ''' combo's list has been initialised, so the selected value exists in its list. A failed
        ''' lookup throws ScreenDataException, which this method does not catch.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                    .DestructionApprovedDateFilterDatePicker.Value = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                    .StockCageStockLocationNameFilterTextBox.Value = Nothing
                    .SalesOrderID = Nothing
                    .OriginatorClientIDFilterComboBox.SelectedValue = Nothing
                    .FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
                    .AssetSerialNoFilterTextBox.Value = Nothing
                    .AssetStatusIDFilterComboBox.SelectedValue = Nothing
                    .CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .ManufacturerIDFilterComboBox.SelectedValue = Nothing
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
                End If

                ' Uses the same client list source as the originator filter further down, with
                ' only the sixth flag different, so the two combos can offer different client
                ' sets.
                Dim consign_cacheItem As CacheItem = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = consign_cacheItem
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
                End If
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
                End If

                Dim AssetType_CacheItem As CacheItem = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = AssetType_CacheItem
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
                End If
                .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
                End If

                ' On first load the approval date defaults to the system date unless the screen
                ' was spawned, in which case the spawn's date is used instead.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then

                        .DestructionApprovedDateFilterDatePicker.Value = APSV.SysDate
                    End If

                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .DestructionApprovedDateFilterDatePicker.Value = _cfg.SpawnParameters.DestructionApprovedDate
                    End If

                End If

                FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
                End If
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

                ' The location filter is remembered across screens through
                ' FilterAutoPopulateHelper. A normal open takes the remembered value, and whatever
                ' ends up selected, including nothing after a spawned open, is then stored back.
                If Not _cfg.IsInitialised Then

                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                    End If
                    FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                End If

                FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
                If Not FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM)
                End If
                .OriginatorClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .OriginatorClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OriginatorClientID
                End If

                FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = APSV.DataLayer.AssetMatchType.Get(True)

                If Not FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM)
                End If
                .FilterAssetMatchTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Data, AssetMatchType.Fields.ASSETMATCHTYPEID, AssetMatchType.Fields.ASSETMATCHTYPENAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .FilterAssetMatchTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterAssetMatchTypeID
                End If

                FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(Nothing, False, False, False, False, False, True, False)
                If Not FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM)
                End If
                .AssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .AssetStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetStatusID
                End If

                FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM)
                End If
                .CompositeOwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .CompositeOwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.CompositeOwnerClientID
                End If

                ' Manufacturer and critical failure category have no spawn value, so after the
                ' first-load clear they always start empty.
                FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
                If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
                End If
                .ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)

                FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(Nothing, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM)
                End If
                .CriticalFailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Data, FailureCategory_List.Fields.FAILURECATEGORYID, FailureCategory_List.Fields.FAILURECATEGORYNAME)

                ' Asset models are loaded only for the selected asset type. With no asset type
                ' selected, the model combo is cleared and disabled through its dependency
                ' permission, so a stale model cannot stay selected.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                    End If

                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                ' Service contracts depend on both the asset type and the consignment client; if
                ' either one is missing, the combo is cleared and disabled.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
                    End If
                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                ' Runs after the lists are loaded so the sales order label matches the current
                ' SalesOrderID; it can also throw ScreenDataException.
                SalesOrderIDFilterSelector_SetDisplayValue()

                ' Events are re-enabled before the validity check. The filter button's modal
                ' permission then hides the button until the required filters are present.
                WFSV.IsSuppressEvents = False
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If
            End With
        End Sub


        ''' <summary>
        ''' Validates filters are allowed to be selected for filtering to occur. This is different that actually checking if the 
        ''' criteria for the filter is itself correct.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            ' Consignment client, asset type and approval date are all required. The date must
            ' also lie within the picker's MinValue and MaxValue; for example, a date one day past
            ' MaxValue returns False. A null date has already returned False above, so the range
            ' checks only see real dates.
            With _cfg.Fields
                If Not .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return False
                If Not .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return False
                If Not .DestructionApprovedDateFilterDatePicker.Value IsNot Nothing Then Return False
                If .DestructionApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso .DestructionApprovedDateFilterDatePicker.Value < .DestructionApprovedDateFilterDatePicker.MinValue Then Return False
                If .DestructionApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso .DestructionApprovedDateFilterDatePicker.Value > .DestructionApprovedDateFilterDatePicker.MaxValue Then Return False
                If Not Filters_IsSelected() Then Return False

                Return True
            End With
        End Function
        ''' <summary>
        ''' Returns true if any filters are selected
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            ' Returns on the first non-null filter value it finds. Text boxes count as selected
            ' whenever their Value is not Nothing, so the result depends on what Value holds once
            ' the user has cleared the box.
            With _cfg.Fields
                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .DestructionApprovedDateFilterDatePicker.Value IsNot Nothing Then Return True
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .HandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .StockCageStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .SalesOrderID IsNot Nothing Then Return True
                If .OriginatorClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .FilterAssetMatchTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AssetSerialNoFilterTextBox.Value IsNot Nothing Then Return True
                If .AssetStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .CompositeOwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AssetModelIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ManufacturerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ServiceContractIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .CriticalFailureCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

                Return False
            End With

        End Function

#Region "Sub Panels"
        ''' <summary>
        ''' Retrieves and sets the display value SalesOrderID label. If the value does not exist in the database or is blank, then
        ''' the display value is cleared.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
            ' Looks up the sales order by ID and shows the full name from the first returned row.
            ' When no ID is set, or the search returns no rows, the display is cleared. A failed
            ' search throws ScreenDataException to the caller.
            With _cfg.Fields
                If .SalesOrderID IsNot Nothing Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)
                    If Not cacheItem.Success Then
                        Throw New ScreenDataException(cacheItem)
                    End If
                    If Not cacheItem.IsEmpty Then
                        .SalesOrderIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SALESORDERFULLNAME)
                    Else
                        .SalesOrderIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SalesOrderIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub


#End Region

#End Region

#End Region

#Region "Save"

        ''' <summary>
        ''' Saves only when the grid is dirty, and reports success through the grid's IsSuccess.
        ''' Failed rows are kept in ErrorData for the next Refresh_Grid to merge back.
        ''' </summary>
        Public Function Grid_Save() As Boolean
            With _cfg.Fields
                If .Grid.IsDirty Then
                    ' Counts are reset first so that SuccessCount and ErrorCount describe only
                    ' this save pass.
                    .Grid.ResetCounts()

                    ' Only rows whose changed flag is True and whose deleted flag is False are
                    ' sent. A null flag makes the comparison Nothing, which Where treats as false,
                    ' so those rows are skipped.
                    For Each changedRow In From queryRow In .Grid.Data Where (queryRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso queryRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False) Select queryRow
                        ' Each row is saved on its own, so one failure does not stop the remaining
                        ' rows; for example, five changed rows with two failures end with
                        ' SuccessCount 3 and ErrorCount 2.
                        Dim resultProc As ProcResult = _cfg.CustomMethods.Grid_GridSave(changedRow)
                        If Not resultProc.Success Then
                            ' Validation failures are expected user errors and are not logged. Any
                            ' other failure is logged before the row is marked.
                            If resultProc.IsNotValidation Then
                                MainForm.LogScreenProcResultError(resultProc)
                            End If
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, resultProc.UserErrorMessage())
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            ' ErrorData is created lazily with DataTable.Clone, which copies the
                            ' grid's columns but not its rows; ImportRow then adds the failed row
                            ' with its error text and flag already set.
                            If .Grid.ErrorData Is Nothing Then
                                .Grid.ErrorData = .Grid.Data.Clone
                            End If
                            .Grid.ErrorData.ImportRow(changedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If
                    Next
                End If
                Return .Grid.IsSuccess
            End With
        End Function

#End Region

    End Class


End Namespace
