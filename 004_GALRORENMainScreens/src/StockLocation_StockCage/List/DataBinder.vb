' Loads and binds the stock-location list screen: RefreshMainFilters fills the filter panel's
' lookup combos from the data layer, sets first-load defaults and enables or locks dependent
' filters, then gates the filter button through Filters_IsValid. Refresh_Grid passes the current
' filter values to StockLocation_StockCageList.Get, appends five bookkeeping columns and merges
' rows held in the grid's ErrorData back into the fresh table before rebinding. Filters_IsValid
' checks date bounds and then defers to Filters_IsSelected, which requires at least one
' non-default filter and writes the validation message. All state lives in the Configuration
' passed to the constructor, whose Fields, IsInitialised, SpawnParameters and abort flags these
' methods read and set.
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DTO
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace StockLocation_StockCage.List

    ''' <summary>
    ''' Keeps no data of its own beyond the configuration; every method works through _cfg.Fields,
    ''' so the configuration's controls must exist before any method here is called.
    ''' </summary>
    Public Class DataBinder


        ''' <summary>
        ''' Shared screen configuration supplying the filter and grid controls, the initialisation
        ''' and spawn flags, the abort-and-close state and, in RefreshMainFilters, the DataBinder
        ''' used to validate filters.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


#Region " Dirty Tracking "

        ''' <summary>
        ''' Starts False; Refresh_Grid sets the grid's own IsDirty flag rather than this property.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region


        ''' <summary>
        ''' Only stores the configuration; nothing is loaded until Refresh_Grid or
        ''' RefreshMainFilters is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub


#Region " Grid - Refresh Grid "

        ''' <summary>
        ''' Reloads the grid from the data layer using the current filter values, then re-merges
        ''' unsaved error rows. Failures are routed to SetAbortAndClose instead of being thrown, and
        ''' the Finally block escalates to MainForm.ScreenCriticalError whenever the abort flag is
        ''' set, whether by this call or earlier.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields
                ' The Get arguments are positional, so their order must match its signature
                ' exactly; each passes whatever SelectedValue, Value or IsChecked currently holds,
                ' including Nothing for an empty combo, text box or date picker.
                Try
                    ' Get the data
                    Grid_DATA.CacheItem = APSV.DataLayer.StockLocation_StockCageList.Get(.IsActiveFilterCheckBox.IsChecked, .LocationIDFilterComboBox.SelectedValue, .StockLocationNameFilterTextBox.Value, .StockCageAssetModelIDFilterComboBox.SelectedValue, .StockCageAssetStatusIDFilterComboBox.SelectedValue, .StockCageServiceContractIDFilterComboBox.SelectedValue, .AddedDateFilterDatePicker.Value, .StockCageFailureCategoryIDFilterComboBox.SelectedValue, .StockCageModelGroupIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .HandlingUnitStockLocationNameFilterTextBox.Value, .StockLocationStockLocationIDFilterComboBox.SelectedValue, .FilterStockLocationStatusIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .LastAssetAuditStocktakeDateFromFilterDatePicker.Value, .LastAssetAuditStocktakeDateToFilterDatePicker.Value, .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value, .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value, .StockCageOwnerClientIDFilterComboBox.SelectedValue, .StockCageReturnReasonIDFilterComboBox.SelectedValue, .IsInternalFilterCheckBox.IsChecked, .IsStockCageForeignAssetFilterCheckBox.IsChecked, .IsStockCageRepatriationFilterCheckBox.IsChecked)

                    ' A failed load is raised as ScreenDataException so the catch below can pass
                    ' its parameter text and user message on; nothing after this line runs, so the
                    ' grid keeps its previous contents.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                    ' Ensure base permissions as per runtime security
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    ' Initialise the datatable
                    Dim dt As DataTable
                    ' The loaded table gets five bookkeeping columns for validity, deletion,
                    ' change and error state, with defaults so every loaded row starts valid, not
                    ' deleted, unchanged and error-free. Error rows are later copied into this
                    ' table by position, so ErrorData must carry the same column layout, these
                    ' five columns included.
                    dt = Grid_DATA.CacheItem.Data

                    ' Add additional columns to the datatable
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    ' Error text defaults to an empty string rather than DBNull, so rows without
                    ' errors still yield a string.
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Merge rows with existing errors and refresh grid
                    If .Grid.ErrorData IsNot Nothing Then
                        ' Initialise array list for affected primary key rows
                        Dim errorRows = New List(Of String)
                        ' Iterate through error data and update applicable rows
                        For Each srcRow As DataRow In .Grid.ErrorData.Rows
                            ' Each error row is matched to the fresh data by StockLocationID; a
                            ' null ID marks a row that is new and is handled in the Else branch.
                            Dim errorPrimaryKey1 As Integer? = srcRow.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName)

                            If errorPrimaryKey1.HasValue Then
                                ' Compares nullable integers, so loaded rows whose StockLocationID
                                ' is null never match; the query is deferred and only evaluated by
                                ' FirstOrDefault below.
                                Dim rows = (From row In dt.Rows
                                            Where CType(row, DataRow).Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName) = errorPrimaryKey1
                                            Select CType(row, DataRow))

                                ' Only the first match is used; if the loaded table held the same
                                ' ID twice, later copies would keep their freshly loaded values.
                                Dim destRow As DataRow = (From row In rows
                                                          Select row).FirstOrDefault

                                ' No match means the record is gone from the reloaded data, so its
                                ' error cannot be shown on the grid and is queued for the summary
                                ' dialog instead. Only the error text from the first asterisk
                                ' onward is kept: for key 42 and text "abc *Name required" the
                                ' entry is the key column name, ": 42", a new line and "*Name
                                ' required".
                                If destRow Is Nothing Then
                                    Dim errorText As String
                                    errorText = srcRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorRows.Add($"{Fields.Grid_Columns.StockLocationID.ColumnName}: {errorPrimaryKey1}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                Else
                                    ' The matched row is overwritten wholesale with the error
                                    ' row's values, copied by position, so the user's unsaved
                                    ' edits and error flags replace the freshly loaded ones.
                                    dt.Rows.Item(dt.Rows.IndexOf(destRow)).ItemArray = srcRow.ItemArray
                                End If
                            Else
                                ' It is new, so adopt a manual process to add the new row
                                Dim newRow As DataRow = dt.NewRow
                                ' New rows are copied into a fresh row because a DataRow cannot
                                ' belong to two tables.
                                newRow.ItemArray = srcRow.ItemArray
                                ' Each new row is inserted at index 0, pushing earlier ones down,
                                ' so new rows end up at the top in the reverse of their ErrorData
                                ' order.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        Next srcRow
                        ' A single dialog lists every error row whose record no longer exists,
                        ' shown once after the loop rather than per row.
                        If errorRows.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorRows.ToArray)}")
                        ' The error button becomes ReadOnly when at least one error row reached
                        ' the grid and Disabled otherwise. For 3 error rows with 1 unmatched, 3 >
                        ' 1 gives ReadOnly; with all 3 unmatched, 3 > 3 is false and it is
                        ' Disabled. New rows with null IDs are never counted as unmatched.
                        If .Grid.ErrorData.Rows.Count > errorRows.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        End If
                        ' Any error data, even if none of it could be shown, marks the grid dirty.
                        .Grid.IsDirty = True
                    Else
                        ' Without error data the grid starts clean and the error button is
                        ' disabled.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        .Grid.IsDirty = False
                    End If

                    ' Clear error data
                    .Grid.ErrorData = Nothing

                    ' Refresh the grid
                    .Grid.RefreshGrid(dt, Nothing)

                    ' Re-apply permissions
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch exScreenData As ScreenDataException
                    ' Screen data failures carry their own parameter text and user-facing message
                    ' into the abort state.
                    _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
                Catch ex As Exception
                    ' Any other exception, including one raised while merging error rows, aborts
                    ' the screen with only the exception itself.
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Check for abort and close
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try

            End With

        End Sub

#End Region


        ''' <summary>
        ''' Rebuilds every filter combo's list from the data layer and, on first load, clears all
        ''' filters and applies defaults. Unlike Refresh_Grid it has no Catch, so a
        ''' ScreenDataException from any lookup propagates to the caller once event suppression has
        ''' been lifted.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Suppress events
                WFSV.IsSuppressEvents = True
                ' Events stay suppressed while controls are reset and repopulated; the Finally
                ' clears the flag even when a lookup throws, and in that case the filter-button
                ' permission step after End Try is skipped.
                Try

                ' Do a full reset when not initialised
                If Not _cfg.IsInitialised Then

                    ' Before initialisation every filter is cleared and every checkbox unchecked;
                    ' several get defaults further down, so IsActive, for example, ends up checked
                    ' unless the screen was opened with spawn call values.
                    .FilterStockLocationStatusIDFilterComboBox.SelectedValue = Nothing
                    .StockLocationNameFilterTextBox.Value = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                    .IsInternalFilterCheckBox.IsChecked = False
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing
                    .StockCageReturnReasonIDFilterComboBox.SelectedValue = Nothing
                    .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                    .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .IsStockCageForeignAssetFilterCheckBox.IsChecked = False
                    .IsStockCageRepatriationFilterCheckBox.IsChecked = False
                    .StockCageAssetModelIDFilterComboBox.SelectedValue = Nothing
                    .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
                    .StockCageAssetStatusIDFilterComboBox.SelectedValue = Nothing
                    .StockCageFailureCategoryIDFilterComboBox.SelectedValue = Nothing
                    .AddedDateFilterDatePicker.Value = Nothing
                    .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
                    .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
                    .LastAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
                    .LastAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
                    .IsActiveFilterCheckBox.IsChecked = False

                End If


                ' StockLocationStatusID
                FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM = APSV.DataLayer.StockLocationStatus.Get(False, True)
                If Not FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM)
                ' Each lookup follows the same pattern: load, throw on failure, then bind the
                ' combo to its ID and name fields. These run before the dependent filters below,
                ' which read the selections these combos hold.
                .FilterStockLocationStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM.Data, StockLocationStatus.Fields.STOCKLOCATIONSTATUSID, StockLocationStatus.Fields.STOCKLOCATIONSTATUSNAME)
                ' Only on first load without spawn values is the status filter preset; later
                ' refreshes keep the user's choice.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .FilterStockLocationStatusIDFilterComboBox.SelectedValue = -1

                ' LocationID
                FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get()
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)
                ' On first load the location filter takes the remembered value from
                ' FilterAutoPopulateHelper unless spawn values are present, and the resulting
                ' selection, spawned or not, is written back to the helper.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                    FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                End If

                ' ConsignmentClientID
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False)
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

                ' OwnerClientID
                FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, False)
                If Not FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM)
                .StockCageOwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)

                ' ReturnReason
                FILTER_PANEL_DATA.StockCageReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get(False)
                If Not FILTER_PANEL_DATA.StockCageReturnReasonID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockCageReturnReasonID_CACHEITEM)
                .StockCageReturnReasonIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageReturnReasonID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONID, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)

                ' AssetTypeID
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
                .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

                ' IsForeignAsset
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsStockCageForeignAssetFilterCheckBox.IsChecked = False

                ' IsStockCageRepatriation
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsStockCageRepatriationFilterCheckBox.IsChecked = False

                ' AssetstatusID
                FILTER_PANEL_DATA.StockCageAssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(, , , True, True)
                ' AssetStatus.Get leaves its first three parameters at their defaults and passes
                ' True for the last two; like the lookups above it is reloaded on every call,
                ' unlike the dependent ones below.
                If Not FILTER_PANEL_DATA.StockCageAssetStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockCageAssetStatusID_CACHEITEM)
                .StockCageAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageAssetStatusID_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)

                ' FailureCategoryID
                FILTER_PANEL_DATA.StockCageFailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get()
                If Not FILTER_PANEL_DATA.StockCageFailureCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockCageFailureCategoryID_CACHEITEM)
                .StockCageFailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageFailureCategoryID_CACHEITEM.Data, FailureCategory_List.Fields.FAILURECATEGORYID, FailureCategory_List.Fields.FAILURECATEGORYNAME)

                ' IsActive
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsActiveFilterCheckBox.IsChecked = True

                ' Refresh dependent values


                ' StockLocationStockLocationID
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The stock location list is filtered by the selected location, so it is only
                    ' loaded when a location is chosen; otherwise the combo is cleared and made
                    ' ReadOnly through its dependency permission.
                    FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(, .LocationIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)
                    .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                    ' Sets only the dependency layer of the combo's permissions; design, runtime
                    ' and modal layers are left as they are.
                    .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                ' StockCageServiceContractID
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Service contracts need both an asset type and a consignment client. The
                    ' condition uses And, so both IsNot tests are evaluated; with either missing
                    ' the combo is cleared and locked.
                    FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                    If Not FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM)
                    .StockCageServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    .StockCageServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .StockCageServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                ' StockCageAssetModelID
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Asset models depend only on the asset type selection.
                    FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(.AssetTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM)
                    .StockCageAssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM.Data, AssetModel_InclUnknown.Fields.ASSETMODELID, AssetModel_InclUnknown.Fields.ASSETMODELNAME)
                    .StockCageAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .StockCageAssetModelIDFilterComboBox.SelectedValue = Nothing
                    .StockCageAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                ' StockCageModelGroupID
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Model groups use the same two parents plus the service contract selection,
                    ' so this block must stay after the service contract block; the contract value
                    ' may still be Nothing when the user has not picked one.
                    FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(, .StockCageServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM)
                    .StockCageModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
                    .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
                    .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                Finally
                ' Enable events
                WFSV.IsSuppressEvents = False
                End Try

                ' Set the modal permission depending on whether the filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    ' The filter button is enabled only when the filters pass validation; the
                    ' Filters_IsValid call above also updates the validation label through
                    ' Filters_IsSelected.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

            End With

        End Sub


#Region " Validation "

        ''' <summary>
        ''' Returns False when any set date filter lies outside its picker's MinValue to MaxValue
        ''' range, then requires at least one selected filter; unset dates are skipped. An
        ''' out-of-range date returns before Filters_IsSelected runs, so the validation label is not
        ''' updated in that case.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                ' AddedDate
                If .AddedDateFilterDatePicker.Value IsNot Nothing AndAlso .AddedDateFilterDatePicker.Value < .AddedDateFilterDatePicker.MinValue Then Return False
                If .AddedDateFilterDatePicker.Value IsNot Nothing AndAlso .AddedDateFilterDatePicker.Value > .AddedDateFilterDatePicker.MaxValue Then Return False
                ' LastNonAssetAuditStocktakeDate
                If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value < .LastNonAssetAuditStocktakeDateFromFilterDatePicker.MinValue Then Return False
                ' Each From and To picker is checked only against its own bounds.
                If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value > .LastNonAssetAuditStocktakeDateFromFilterDatePicker.MaxValue Then Return False
                If .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value < .LastNonAssetAuditStocktakeDateToFilterDatePicker.MinValue Then Return False
                If .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value > .LastNonAssetAuditStocktakeDateToFilterDatePicker.MaxValue Then Return False
                ' LastAssetAuditStocktakeDate
                If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastAssetAuditStocktakeDateFromFilterDatePicker.Value < .LastAssetAuditStocktakeDateFromFilterDatePicker.MinValue Then Return False
                If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastAssetAuditStocktakeDateFromFilterDatePicker.Value > .LastAssetAuditStocktakeDateFromFilterDatePicker.MaxValue Then Return False
                If .LastAssetAuditStocktakeDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastAssetAuditStocktakeDateToFilterDatePicker.Value < .LastAssetAuditStocktakeDateToFilterDatePicker.MinValue Then Return False
                If .LastAssetAuditStocktakeDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastAssetAuditStocktakeDateToFilterDatePicker.Value > .LastAssetAuditStocktakeDateToFilterDatePicker.MaxValue Then Return False

                ' Contains filter values
                Return Filters_IsSelected()
            End With

        End Function


        ''' <summary>
        ''' Returns True at the first filter that differs from its cleared state, otherwise sets the
        ''' validation message and returns False. The label is cleared first, so a True result
        ''' always leaves it empty.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean

            With _cfg.Fields
                ' reset error
                .Filter_ValidationLabel.Caption = ""

                If .FilterStockLocationStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockLocationStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .HandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .IsInternalFilterCheckBox.IsChecked Then Return True
                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockCageOwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockCageReturnReasonIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockCageServiceContractIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .IsStockCageForeignAssetFilterCheckBox.IsChecked = True Then Return True
                If .IsStockCageRepatriationFilterCheckBox.IsChecked = True Then Return True
                If .StockCageAssetModelIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockCageModelGroupIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockCageAssetStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .StockCageFailureCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AddedDateFilterDatePicker.Value IsNot Nothing Then Return True
                If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value IsNot Nothing Then Return True
                If .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value IsNot Nothing Then Return True
                If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value IsNot Nothing Then Return True
                If .LastAssetAuditStocktakeDateToFilterDatePicker.Value IsNot Nothing Then Return True
                ' IsActive counts the other way round: it defaults to checked, so only unchecking
                ' it is a filter. With every other filter empty and IsActive checked the method
                ' returns False and shows the message; unchecking IsActive alone returns True.
                If .IsActiveFilterCheckBox.IsChecked = False Then Return True
                .Filter_ValidationLabel.Caption = "Please select at least one filter"
                Return False
            End With

        End Function

#End Region


    End Class

End Namespace
