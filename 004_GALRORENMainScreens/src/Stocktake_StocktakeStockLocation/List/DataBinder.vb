' Loads and binds data for a stocktake stock location list screen. It fills the filter panel's
' combo boxes from the data layer, queries the grid with the chosen filters, and saves changed
' grid rows. All state is read from and written to the shared Configuration's Fields, and
' WFSV.IsSuppressEvents is raised while values are set from code. Grid_Save gathers rows that
' failed to save into Grid.ErrorData, and the next Refresh_Grid merges those rows back into the
' freshly loaded table, reports any it cannot place, and then clears ErrorData. Filter defaults
' come from spawn parameters or stored field values, and are applied only before the configuration
' is initialised.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Stocktake_StocktakeStockLocation.List

    ''' <summary>
    ''' Binds one screen's controls and grid to data. Every method works through the Configuration
    ''' passed in, so the screen's other parts see the same field and grid state.
    ''' </summary>
    Public Class DataBinder

#Region "Form Level Variables"

        ''' <summary>
        ''' Shared screen configuration. It supplies Fields (controls and values), SpawnParameters,
        ''' the IsInitialised flag, CustomMethods for saving, and the abort-and-close state used by
        ''' error handling.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "New()"

        ''' <summary>
        ''' Starts clean. IsDirty is False until something outside these methods sets it.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            Me.IsDirty = False
            Me._cfg = configuration
        End Sub

#End Region

#Region "IsDirty()"

        ''' <summary>
        ''' Screen-level dirty flag. It is separate from Grid.IsDirty, which drives saving, and
        ''' RefreshControls resets it to False.
        ''' </summary>
        Public Property IsDirty() As Boolean

#End Region

#Region "Refresh Methods"

        ''' <summary>
        ''' Before the configuration is initialised, this clears the stored LocationID and
        ''' StocktakeID. RefreshMainFilters later reads those two fields as the default location and
        ''' stocktake filter selections when no spawn values are given.
        ''' </summary>
        Public Sub RefreshControls()
            With Me._cfg.Fields

                ' Events are suppressed so that clearing these values does not trigger change
                ' handlers partway through the refresh.
                WFSV.IsSuppressEvents = True
                If Not Me._cfg.IsInitialised Then
                    .LocationID = Nothing
                    .StocktakeID = Nothing
                End If
                WFSV.IsSuppressEvents = False

                Me.IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Reloads the grid from the current filter values, adds the bookkeeping columns, and
        ''' re-inserts rows that failed to save last time. Any failure marks the screen to abort and
        ''' close instead of throwing to the caller.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim mainDataTable As DataTable
            With Me._cfg.Fields

                Try
                    ' Each checkbox argument uses IsChecked.Value, so every checkbox must hold a
                    ' value here. On first load, RefreshMainFilters sets all of them to True or
                    ' False. The result is kept in Grid_DATA.CacheItem and also becomes the grid's
                    ' table.
                    Grid_DATA.CacheItem = APSV.DataLayer.StockLocation_StockCageMixedAssetList.Get(.FilterAssetSerialNoFilterTextBox.Value, .FilterConsignmentClientIDFilterComboBox.SelectedValue, .FilterDispatchOrderIDFilterComboBox.SelectedValue, .FilterSalesOrderID, .FilterServiceContractIDFilterComboBox.SelectedValue, .HasMixedAssetFilterCheckBox.IsChecked.Value, .HasMixedAssetModelFilterCheckBox.IsChecked.Value, .HasMixedAssetStatusFilterCheckBox.IsChecked.Value, .HasMixedAssetTypeFilterCheckBox.IsChecked.Value, .HasMixedConsignmentClientFilterCheckBox.IsChecked.Value, .HasMixedServiceContractFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .StockLocationNameFilterTextBox.Value, .IsNotInternalFilterCheckBox.IsChecked.Value, .HandlingUnitStockLocationNameFilterTextBox.Value, .StocktakeIDFilterComboBox.SelectedValue, .HasMixedFailureCategoryFilterCheckBox.IsChecked.Value, .HasMixedForeignAssetFilterCheckBox.IsChecked.Value, .StockLocationStockLocationIDFilterComboBox.SelectedValue, .HasMixedOwnerClientFilterCheckBox.IsChecked.Value, .HasMixedRepatriationFilterCheckBox.IsChecked.Value)

                    ' A failed query becomes a ScreenDataException, which the first Catch turns
                    ' into an abort with the cache item's details.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                    ' The runtime permission is set here but only takes effect through
                    ' ApplyPermissionType at the end of the Try block.
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    mainDataTable = Grid_DATA.CacheItem.Data


                    'Extra Cols for grid use and Column Error button / Descriptive Rows problems.
                    mainDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                    ' The flag columns are added before the merge so that the fresh table has the
                    ' columns that error rows carry. Without them, the later ItemArray copies
                    ' would not line up. New rows default to valid, not deleted, unchanged and
                    ' error-free.
                    mainDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    mainDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    mainDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    mainDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'Merge Grid.ErrorData into Grid.Data
                    'This makes rows that have had errors (and failed to save) visible.
                    If .Grid.ErrorData IsNot Nothing Then

                        'Write Rows WHERE ERROR and couldn't be merged to a list.
                        Dim unmappedErrorMessages As New List(Of String)

                        ' Error rows are handled three ways. A row whose ID is found in the fresh
                        ' data overwrites that row. A row with an ID that is no longer present is
                        ' only reported. A row with no ID is inserted as a new row.
                        For Each errorRow As DataRow In .Grid.ErrorData.Rows

                            ' A null StockCageStockLocationID marks a row that was never stored,
                            ' so there is nothing in the fresh data to match it against.
                            Dim errorStockCageStockLocationID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.StockCageStockLocationID.ColumnName)
                            If Not errorStockCageStockLocationID Is Nothing Then
                                ' This looks up the freshly loaded row with the same ID. Rows with
                                ' a null ID never match, because the nullable comparison does not
                                ' yield True.
                                Dim match = From row As DataRow In mainDataTable.Rows
                                            Where row.Field(Of Integer?)(Fields.Grid_Columns.StockCageStockLocationID.ColumnName) = errorStockCageStockLocationID
                                            Select row

                                ' No match means the row no longer comes back from the query with
                                ' these filters, so its error can only be shown in the message box
                                ' below.
                                If Not match.Any() Then
                                    'Write in Info Msg Box, to show the Row error message (for the now Non Existent Grid Row).
                                    'And still be able to present a Red error row in the Grid.
                                    'NOTE: When this row is corrected (in the Info Msg Box) and saved. It's Removed from here.
                                    Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The message line holds the ID column name and value, then
                                    ' the part of the error text from its first '*' onward. For
                                    ' example, ID 42 gives "StockCageStockLocationID: 42" followed
                                    ' by that text on the next line.
                                    unmappedErrorMessages.Add($"{Fields.Grid_Columns.StockCageStockLocationID.ColumnName}: {errorStockCageStockLocationID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")}")
                                Else
                                    ' The whole matched row is replaced with the error row's
                                    ' values, including the user's edits, the error flag and the
                                    ' error text, so the grid shows it as an error row again.
                                    mainDataTable.Rows(mainDataTable.Rows.IndexOf(match(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                ' An unsaved new row that failed is re-added at the top of the
                                ' grid so the user sees it first.
                                Dim newRow As DataRow = mainDataTable.NewRow()
                                newRow.ItemArray = errorRow.ItemArray
                                mainDataTable.Rows.InsertAt(newRow, 0)
                            End If

                        Next

                        'Display in Info Msg Box if has Rows/Row Error messages.
                        If unmappedErrorMessages.Count > 0 Then
                            ' One message box lists every row that could not be placed, separated
                            ' by new lines.
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, unmappedErrorMessages.ToArray())}")
                        End If

                        'Show the Red Error button when Row Errors exist.
                        If .Grid.ErrorData.Rows.Count > unmappedErrorMessages.Count Then
                            ' If at least one error row was placed on the grid, the error button
                            ' column is shown. For example, with 3 error rows and 1 unmapped, 3 >
                            ' 1 gives ReadOnly. With 2 error rows and 2 unmapped, it is Disabled.
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        End If

                        ' Keeping the grid dirty lets the next Grid_Save retry the merged rows,
                        ' since they still carry their changed flags.
                        .Grid.IsDirty = True

                    Else

                        ' With no pending errors, the error button column is hidden and the
                        ' freshly loaded grid counts as unchanged.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        ' Grid_Save does nothing while Grid.IsDirty is False, so a clean reload
                        ' has nothing to save.
                        .Grid.IsDirty = False

                    End If

                    ' ErrorData is cleared once merged so that a later refresh does not merge the
                    ' same rows again. A new save rebuilds it from scratch.
                    .Grid.ErrorData = Nothing

                    'Refresh Grid with New Data Table and "Select Rows".
                    .Grid.RefreshGrid(mainDataTable, Nothing)

                    ' This applies the Enabled runtime permission set earlier, along with any
                    ' other permission types on the grid.
                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
                    ' The screen-specific details from the exception are passed on so the abort
                    ' can show the user message and parameter text.
                    Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    Me._cfg.SetAbortAndClose(ex)
                Finally
                    ' This runs on success and failure alike. The critical-error path is only
                    ' taken when one of the Catch blocks has marked the configuration to abort.
                    If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
                End Try

            End With
        End Sub

        ''' <summary>
        ''' Loads every filter list and sets which filters are enabled. On first load it clears all
        ''' filters and applies defaults. A data failure throws a ScreenDataException to the caller,
        ''' because this method has no Catch.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With Me._cfg.Fields

                ' Events stay suppressed until every list and value is set. Each dependent filter
                ' below is built from the parent selections already made, not from change events.
                WFSV.IsSuppressEvents = True

                ' Before initialisation, every filter starts empty or unchecked. The defaults and
                ' spawn values set below then replace some of them.
                If Not Me._cfg.IsInitialised Then

                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .StocktakeIDFilterComboBox.SelectedValue = Nothing
                    .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                    .StockLocationNameFilterTextBox.Value = Nothing
                    .FilterConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .FilterSalesOrderID = Nothing
                    .FilterDispatchOrderIDFilterComboBox.SelectedValue = Nothing
                    .FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .FilterAssetSerialNoFilterTextBox.Value = Nothing
                    .HasMixedAssetFilterCheckBox.IsChecked = False
                    .HasMixedOwnerClientFilterCheckBox.IsChecked = False
                    .HasMixedConsignmentClientFilterCheckBox.IsChecked = False
                    .HasMixedServiceContractFilterCheckBox.IsChecked = False
                    .HasMixedAssetTypeFilterCheckBox.IsChecked = False
                    .HasMixedAssetModelFilterCheckBox.IsChecked = False
                    .HasMixedAssetStatusFilterCheckBox.IsChecked = False
                    .HasMixedFailureCategoryFilterCheckBox.IsChecked = False
                    .HasMixedForeignAssetFilterCheckBox.IsChecked = False
                    .HasMixedRepatriationFilterCheckBox.IsChecked = False
                    .IsNotInternalFilterCheckBox.IsChecked = False
                End If

                'Location ID
                FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
                ' Each list load is checked at once, so a later control is never set up from a
                ' failed cache item.
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

                If Not Me._cfg.IsInitialised Then
                    ' Without spawn parameters, the location filter defaults to the stored
                    ' Fields.LocationID. With spawn parameters, the spawned LocationID is used
                    ' instead.
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = Me._cfg.Fields.LocationID
                    If Me._cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = Me._cfg.SpawnParameters.LocationID
                End If

                'Filter Consignment Client ID
                FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
                ' The consignment client list must be loaded before the dispatch order, service
                ' contract and sales order filters below, which all depend on its selection.
                If Not FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM)
                .FilterConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

                If Not Me._cfg.IsInitialised Then
                    ' Only a spawn call presets the consignment client. A normal open leaves it
                    ' empty.
                    If Me._cfg.SpawnParameters.HasSpawnCallValue Then .FilterConsignmentClientIDFilterComboBox.SelectedValue = Me._cfg.SpawnParameters.FilterConsignmentClientID
                End If

                'Has Mixed Asset
                If Not Me._cfg.IsInitialised Then
                    ' With no spawn call, Has Mixed Asset defaults to checked. A spawn call uses
                    ' its own HasMixedAsset value. Filters_IsSelected counts this box as a
                    ' selection only when it is unchecked.
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedAssetFilterCheckBox.IsChecked = True
                    If Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedAssetFilterCheckBox.IsChecked = Me._cfg.SpawnParameters.HasMixedAsset
                End If

                'Has Mixed Owner Client
                If Not Me._cfg.IsInitialised Then
                    ' These Has Mixed checkboxes default to unchecked on a normal open. A spawn
                    ' call leaves them as cleared above, which is also unchecked.
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedOwnerClientFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Consignment Client
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedConsignmentClientFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Service Contract
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedServiceContractFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Asset Type
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedAssetTypeFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Asset Model
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedAssetModelFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Asset Status
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedAssetStatusFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Failure Category
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedFailureCategoryFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Foreign Asset
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedForeignAssetFilterCheckBox.IsChecked = False
                End If

                'Has Mixed Repatriation
                If Not Me._cfg.IsInitialised Then
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .HasMixedRepatriationFilterCheckBox.IsChecked = False
                End If

                'Is Not Internal
                If Not Me._cfg.IsInitialised Then
                    ' Is Not Internal defaults to checked on a normal open, or takes the spawned
                    ' IsNotInternal value. As with Has Mixed Asset, only the unchecked state
                    ' counts as a selection.
                    If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .IsNotInternalFilterCheckBox.IsChecked = True
                    If Me._cfg.SpawnParameters.HasSpawnCallValue Then .IsNotInternalFilterCheckBox.IsChecked = Me._cfg.SpawnParameters.IsNotInternal
                End If

                'Stock Location StockLocationID
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then

                    ' Stock locations are loaded only for the selected location. With no location,
                    ' the filter is cleared and made read-only, so it cannot keep a value from
                    ' another location.
                    FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                    If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)
                    .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                    ' DependencyPermissionType is used for filters that depend on a parent
                    ' selection, apart from the other permission types set elsewhere.
                    .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                'StocktakeID
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then

                    ' Stocktakes are also listed per location. The default or spawned stocktake is
                    ' applied only in this branch, so it is dropped when no location is selected.
                    FILTER_PANEL_DATA.StocktakeID_CACHEITEM = APSV.DataLayer.Stocktake_SimpleList.Get(.LocationIDFilterComboBox.SelectedValue, Nothing)
                    If Not FILTER_PANEL_DATA.StocktakeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StocktakeID_CACHEITEM)
                    .StocktakeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StocktakeID_CACHEITEM.Data, Stocktake_SimpleList.Fields.STOCKTAKEID, Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
                    If Not Me._cfg.IsInitialised Then
                        If Not Me._cfg.SpawnParameters.HasSpawnCallValue Then .StocktakeIDFilterComboBox.SelectedValue = Me._cfg.Fields.StocktakeID
                        If Me._cfg.SpawnParameters.HasSpawnCallValue Then .StocktakeIDFilterComboBox.SelectedValue = Me._cfg.SpawnParameters.StocktakeID
                    End If
                    .StocktakeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .StocktakeIDFilterComboBox.SelectedValue = Nothing
                    .StocktakeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                'Filter Sales Order ID
                If .FilterConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The sales order selector has no list of its own. It is only enabled or
                    ' disabled by the consignment client choice, and its value is in
                    ' Fields.FilterSalesOrderID.
                    .FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                'Filter Dispatch Order ID
                If .FilterConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Dispatch orders are limited to the selected consignment client. Without a
                    ' client, the filter is cleared and made read-only.
                    FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM = APSV.DataLayer.DispatchOrder_SimpleList.Get(.FilterConsignmentClientIDFilterComboBox.SelectedValue, True, Nothing)
                    If Not FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM)
                    .FilterDispatchOrderIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM.Data, DispatchOrder_SimpleList.Fields.DISPATCHORDERID, DispatchOrder_SimpleList.Fields.DISPATCHORDERFULLNAME)
                    .FilterDispatchOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterDispatchOrderIDFilterComboBox.SelectedValue = Nothing
                    .FilterDispatchOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                'Filter Service Contract ID
                If .FilterConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Service contracts are also limited to the selected consignment client, and
                    ' follow the same clear and read-only rule when no client is chosen.
                    FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, Nothing, Nothing, .FilterConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                    If Not FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM)
                    .FilterServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    .FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                'Reset Non-Data Bound Stuff.
                Me.FilterSalesOrderIDFilterSelector_SetDisplayValue()

                ' Events are re-enabled only after all dependent lists are consistent with their
                ' parents.
                WFSV.IsSuppressEvents = False

                ' The filter button is enabled only when the filters are valid, which in practice
                ' requires a selected location.
                If Me._cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

            End With
        End Sub

#End Region

#Region "Validation"

        ''' <summary>
        ''' A location must be selected. When it is, Filters_IsSelected returns True at its first
        ''' check, so the location is what decides the result.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            If Not Me._cfg.Fields.LocationIDFilterComboBox.SelectedValue.HasValue Then Return False

            If Not Filters_IsSelected() Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Returns True when any filter differs from its empty state. Has Mixed Asset and Is Not
        ''' Internal default to checked, so an unchecked value counts as a selection for those two.
        ''' All the other checkboxes count only when checked. For example, unchecking Is Not
        ''' Internal alone returns True.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean

            With Me._cfg.Fields

                If .LocationIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .StockLocationStockLocationIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .StocktakeIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .HandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .StockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .FilterConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .FilterSalesOrderID.HasValue Then Return True
                If .FilterDispatchOrderIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .FilterServiceContractIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .FilterAssetSerialNoFilterTextBox.Value IsNot Nothing Then Return True
                ' If IsChecked is Nothing, Not gives Nothing, which the If treats as False, so an
                ' unset box does not count.
                If Not .HasMixedAssetFilterCheckBox.IsChecked Then Return True
                If .HasMixedOwnerClientFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedConsignmentClientFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedServiceContractFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedAssetTypeFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedAssetModelFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedAssetStatusFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedFailureCategoryFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedForeignAssetFilterCheckBox.IsChecked = True Then Return True
                If .HasMixedRepatriationFilterCheckBox.IsChecked = True Then Return True
                If Not .IsNotInternalFilterCheckBox.IsChecked Then Return True

                Return False

            End With

        End Function

#End Region

#Region "Misc Procedures and Functions"

        ''' <summary>
        ''' Shows the selected sales order's full name in the selector, because the selector is not
        ''' data-bound. It throws a ScreenDataException if the lookup fails.
        ''' </summary>
        Public Sub FilterSalesOrderIDFilterSelector_SetDisplayValue()

            With Me._cfg.Fields

                If .FilterSalesOrderID IsNot Nothing Then
                    Dim cacheItem As CacheItem
                    ' The search is run by the stored sales order ID. The first returned row
                    ' supplies the display name.
                    cacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .FilterSalesOrderID, False, False, False, False)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsEmpty Then
                        .FilterSalesOrderIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SALESORDERFULLNAME)
                    Else
                        .FilterSalesOrderIDFilterSelector.Value = Nothing ' If the data isn't found, re-set to null so the displayed value does not persist.
                    End If
                Else
                    .FilterSalesOrderIDFilterSelector.Value = Nothing ' If the data isn't found, re-set to null so the displayed value does not persist.
                End If

            End With

        End Sub

#End Region

#Region "Saving"

        ''' <summary>
        ''' Saves each changed grid row through CustomMethods.Grid_GridSave and records a success
        ''' count or an error for each one. Rows that fail are copied into Grid.ErrorData for the
        ''' next Refresh_Grid to merge back. The result comes from Grid.IsSuccess, which is
        ''' evaluated even when nothing was dirty.
        ''' </summary>
        Public Function Grid_Save() As Boolean

            With Me._cfg.Fields
                If .Grid.IsDirty Then

                    ' Counts start from zero on each save, so IsSuccess reflects only this run.
                    .Grid.ResetCounts()

                    ' Only rows flagged as changed and not flagged as deleted are saved. A null
                    ' flag does not count as True, so such rows are skipped.
                    For Each changedRow As DataRow In (From candidateRow As DataRow In .Grid.Data
                                                       Where candidateRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not candidateRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                                       Select candidateRow)

                        Dim result As ProcResult
                        result = Me._cfg.CustomMethods.Grid_GridSave(changedRow)
                        If Not result.Success Then
                            ' Only failures that are not validation failures are logged.
                            ' Validation failures reach the user only through the row's error
                            ' text.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' The first failure creates ErrorData as an empty copy of the grid's
                            ' table structure, so imported rows keep every column, including the
                            ' error flag and text just set. For example, if 3 changed rows have 1
                            ' failure, the result is SuccessCount 2, ErrorCount 1, and one row in
                            ' ErrorData.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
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
