' Loads one dispatch order and the sales-order lines that can be approved against it, and saves
' the lines the user changed. RefreshControls fetches the order into SCREENDATA and copies its
' values into _cfg.Fields. RefreshMainFilters then fills the filter combo boxes into
' FILTER_PANEL_DATA, using IsMixedRepatStockCage as RefreshControls last set it.
' Refresh_SalesOrderLine_DispatchApprovalGrid queries the lines using those filters plus
' DispatchOrderID and IsRepatriation. SalesOrderLine_DispatchApprovalGrid_Save copies rows that
' fail to save into the grid's ErrorData, and the next grid refresh merges those rows back over
' the freshly loaded data.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports System.Runtime.CompilerServices
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls.Grids
Namespace SalesOrderLine_DispatchApproval.Details

    Public Class DataBinder

        ''' <summary>
        ''' Every method reads and writes screen state through this configuration: its Fields, its
        ''' SpawnParameters, the IsInitialised and abort flags, and CustomMethods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor and again at the end of RefreshControls; nothing in this
        ''' class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the order named by DispatchOrderID into SCREENDATA.CacheItem, or clears the
        ''' cache when there is no ID, so the reads in RefreshControls never use a previous order's
        ''' row. There is no Try here, so a ScreenDataException passes straight out through
        ''' RefreshControls to its caller.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .DispatchOrderID.HasValue Then
                    Dim screenCache As CacheItem = APSV.DataLayer.DispatchOrder.Get(.DispatchOrderID)
                    If Not screenCache.Success Then Throw New ScreenDataException(screenCache)
                    ' A result with zero rows is rejected just as firmly as one with several,
                    ' because every later GetSingleValue call reads the one row.
                    If Not screenCache.IsSingleRow Then Throw New ScreenDataException(screenCache, True)
                    SCREENDATA.CacheItem = screenCache
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Copies the loaded order's values into the field set. On the first run it resets the
        ''' fields to defaults and takes the order ID from the spawn parameters; on later runs it
        ''' keeps the current ID and reloads that order. Events stay suppressed while the values are
        ''' assigned.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                'firstly set enable/edit/security/visible/default values/reset values etc for ALL controls.
                WFSV.IsSuppressEvents = True
                'If not previously initialised as a screen then set the default values and then initialise the screen
                If Not _cfg.IsInitialised Then
                    ' DispatchOrderID is cleared along with the other fields and then replaced
                    ' from the spawn parameters, so a spawn without an ID leaves the screen with
                    ' no order and LoadScreenData clears the cache.
                    .ConsignmentClientID = Nothing
                    .DispatchApprovedAssetCount = Nothing
                    .DispatchOrderID = Nothing
                    .IsComplete = False
                    .IsMixedRepatStockCage = False
                    .IsRepatriation = False
                    .IsSingle = False
                    .IsSpecifiedSerialNo = False
                    .OwnerClientID = Nothing
                    .SubtitleText = Nothing
                    .DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID
                End If
                'load screen data
                LoadScreenData()
                ' Reads an abort flag that may already have been set elsewhere. Suppression is
                ' lifted before returning, so event handling is not left switched off after an
                ' aborted load.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If
                'Set the displayed value of controls
                'About to set the ConsignmentClientID value.
                If .DispatchOrderID IsNot Nothing Then
                    ' Each value below is read from the single cached row only when an order ID
                    ' exists. With no order, the field keeps its reset default on the first run,
                    ' or its current value on later runs.
                    .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.CONSIGNMENTCLIENTID, True)
                Else
                    If Not _cfg.IsInitialised Then
                        ' With no order, the consignment client comes from the spawn parameters,
                        ' but only on the first initialisation; the empty Else keeps the current
                        ' value on later refreshes.
                        .ConsignmentClientID = _cfg.SpawnParameters.ConsignmentClientID
                    Else
                    End If
                End If
                'About to set the DispatchApprovedAssetCount value.
                If .DispatchOrderID IsNot Nothing Then
                    .DispatchApprovedAssetCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHAPPROVEDASSETCOUNT, True)
                Else
                End If
                'About to set the IsComplete value.
                If .DispatchOrderID IsNot Nothing Then
                    ' Flag columns are read as a non-nullable Boolean, while the ID columns above
                    ' are read as Integer?, so an ID can stay empty.
                    .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.ISCOMPLETE, True)
                Else
                End If
                'About to set the IsMixedRepatStockCage value.
                If .DispatchOrderID IsNot Nothing Then
                    .IsMixedRepatStockCage = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.ISMIXEDREPATSTOCKCAGE, True)
                Else
                End If
                'About to set the IsRepatriation value.
                If .DispatchOrderID IsNot Nothing Then
                    .IsRepatriation = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.ISREPATRIATION, True)
                Else
                End If
                'About to set the IsSingle value.
                If .DispatchOrderID IsNot Nothing Then
                    .IsSingle = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.ISSINGLE, True)
                Else
                End If
                'About to set the IsSpecifiedSerialNo value.
                If .DispatchOrderID IsNot Nothing Then
                    .IsSpecifiedSerialNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.ISSPECIFIEDSERIALNO, True)
                Else
                End If
                'About to set the OwnerClientID value.
                If .DispatchOrderID IsNot Nothing Then
                    .OwnerClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.OWNERCLIENTID, True)
                Else
                End If
                'About to set the SubtitleText value.
                If .DispatchOrderID IsNot Nothing Then
                    ' SubtitleText is the value GetScreenSubTitle hands back. It stays Nothing
                    ' when there is no order.
                    .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.SUBTITLETEXT, True)
                Else
                End If
                'final tidyup so that FilterPanel filters data is in sync
                WFSV.IsSuppressEvents = False
                ' The field values now match the stored order, so the screen is reported as
                ' unchanged.
                IsDirty = False
            End With
        End Sub


        Public Sub SetControlInitialValues()
        End Sub

        'Gen.RefreshGridFunctionsGenerator
        Public Sub Refresh_SalesOrderLine_DispatchApprovalGrid()
            ' Reloads the approval grid for the current order. Filter values and the error rows
            ' left by the last save are applied in this order: the query runs, bookkeeping columns
            ' are added, the error rows are merged, and then the grid is refreshed.
            With _cfg.Fields
                ' Any exception is turned into the configuration's abort state instead of escaping
                ' to the caller. The Finally block then reports it as a critical screen error.
                Try

                    ' Without an order there is no query, and the grid is only disabled.
                    If .DispatchOrderID IsNot Nothing Then
                        ' The arguments are passed by position, so their order has to match the
                        ' Get signature. Filter selections come from the controls that
                        ' RefreshMainFilters filled, and DispatchOrderID and IsRepatriation come
                        ' from RefreshControls.
                        SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_DispatchApprovalList.Get(
                            .AssetModelIDFilterComboBox.SelectedValue,
                            .AssetSerialNoFilterTextBox.Value,
                            .AssetTypeIDFilterComboBox.SelectedValue,
                            .ConsignmentClientIDFilterComboBox.SelectedValue,
                            .OwnerClientIDFilterComboBox.SelectedValue,
                            .SalesOrderID,
                            .ManufacturerIDFilterComboBox.SelectedValue,
                            .LocationIDFilterComboBox.SelectedValue,
                            .FilterAssetMatchTypeIDFilterComboBox.SelectedValue,
                            .IsInStorageFilterCheckBox.IsChecked.Value,
                            .IsNotInStorageFilterCheckBox.IsChecked.Value,
                            .FailureCategoryIDFilterComboBox.SelectedValue,
                            .FilterAssetStatusIDFilterComboBox.SelectedValue,
                            .DispatchOrderID,
                            .HandlingUnitStockLocationNameFilterTextBox.Value,
                            .RepatAssetDecisionIDFilterComboBox.SelectedValue,
                            .IsRepatriation,
                            .StockLocationNameFilterTextBox.Value,
                            .ReturnReasonIDFilterComboBox.SelectedValue,
                            .ModelGroupIDFilterComboBox.SelectedValue,
                            .WorkflowTypeIDFilterComboBox.SelectedValue,
                            .ServiceContractIDFilterComboBox.SelectedValue
                        )
                        ' The exception is caught below and becomes an abort with the cache item's
                        ' details.
                        If Not SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem)
                        .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.RuntimePermissionType = PermissionType.Allowed
                        'here for dotnet.upsert support
                        Dim otable As DataTable = SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem.Data

                        ' These bookkeeping columns give each fetched row default values: valid,
                        ' not deleted, unchanged, no error, and empty error text. Save reads
                        ' HASCHANGED and ISDELETED and writes ERRORTEXT and ERRORFLAG. The
                        ' ItemArray copies below assign by position, so this layout has to line up
                        ' with the columns of the stored error rows.
                        otable.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        otable.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        otable.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        otable.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        otable.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        'only process errors if it exists
                        If .SalesOrderLine_DispatchApprovalGrid.ErrorData IsNot Nothing Then
                            ' Collects a description of each error row whose grid row no longer
                            ' exists in the fresh data, so all of them can be reported in one
                            ' message.
                            Dim errorRowsToIgnore As New List(Of String)
                            For Each errorRow As DataRow In .SalesOrderLine_DispatchApprovalGrid.ErrorData.Rows
                                'at minimum, each error row needs at least one unique column from the grid to re-locate the original grid row for display
                                Dim localkey As Nullable(Of Integer) = errorRow.Field(Of Integer?)(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderLineID.ColumnName)

                                If localkey IsNot Nothing Then
                                    ' Finds the freshly loaded row with the same SalesOrderLineID.
                                    ' With a duplicate key, only the first match is overwritten
                                    ' below.
                                    Dim matchingRows = otable.Rows.Cast(Of DataRow)() _
                                                                   .Where(Function(row As DataRow) row.Field(Of Integer?)(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderLineID.ColumnName) = localkey) _
                                                                   .Select(Function(row As DataRow) row _
                                                                   )
                                    'always check this as we may reload a screen with an existing error while another user has subsequently deleted our grid row.
                                    'thus it will not be shown/updated and we would then error when attempting process screen saves
                                    If Not matchingRows.Any Then
                                        'get the error text
                                        Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Builds one entry per missing row from the key and the
                                        ' error text, taken from its first '*' onward. For key 42
                                        ' and the text "Save failed *Qty too high", the entry is
                                        ' the column name, ": 42", a line break, then "*Qty too
                                        ' high".
                                        errorRowsToIgnore.Add($"{Fields.SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderLineID.ColumnName}: {localkey}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                    Else
                                        ' Overwrites the freshly loaded values with the error
                                        ' row's values. The user then sees their unsaved edits
                                        ' along with the error text and flag, not what the
                                        ' database holds.
                                        otable.Rows(otable.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    'insert at top of table START if this row is a new row
                                    Dim newrow As DataRow = otable.NewRow()
                                    ' A row with no key has no database counterpart, so its values
                                    ' are copied into a new row placed first in the table.
                                    newrow.ItemArray = errorRow.ItemArray
                                    otable.Rows.InsertAt(newrow, 0)
                                    'insert at top of table FINISH
                                End If
                            Next

                            'notify user of affected row(s)
                            If errorRowsToIgnore.Count > 0 Then
                                ' Shown once for all missing rows, after the loop has finished.
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorRowsToIgnore.ToArray)}", False)
                            End If

                            ' The error button is read-only when at least one error row reached
                            ' the grid, and disabled when every error row was dropped. For
                            ' example, 3 error rows with 1 missing gives ReadOnly; 3 rows with 3
                            ' missing gives Disabled.
                            If .SalesOrderLine_DispatchApprovalGrid.ErrorData.Rows.Count > errorRowsToIgnore.Count Then
                                Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                            Else
                                Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            End If

                            ' Save only runs when the grid is dirty, so marking it dirty lets the
                            ' restored rows be saved again without further edits.
                            .SalesOrderLine_DispatchApprovalGrid.IsDirty = True
                        Else
                            Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            .SalesOrderLine_DispatchApprovalGrid.IsDirty = False
                        End If
                        ' Cleared after the merge so the same error rows are not merged again on
                        ' the next refresh; Save creates a new table if more rows fail.
                        .SalesOrderLine_DispatchApprovalGrid.ErrorData = Nothing
                        ' Receives the table with the extra columns and any merged error rows.
                        .SalesOrderLine_DispatchApprovalGrid.RefreshGrid(otable, Nothing)
                        .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.DesignPermissionType = PermissionType.Allowed
                    Else
                        ' No order means no rows to approve, so the grid cannot be used.
                        .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    End If
                    ' Runs in both branches, so the permissions just set take effect whether or
                    ' not the grid was loaded.
                    .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    ' A ScreenDataException carries its message, parameters and user message into
                    ' the abort state. Any other exception passes only the exception itself.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    ' The abort flag is checked on every exit, whether or not this method threw. A
                    ' flag already set before this method ran is reported here too.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Fills every filter list and works out which dependent filters are usable. There is no
        ''' Try here, so a failed lookup throws a ScreenDataException to the caller. Dependent lists
        ''' are loaded only after the selections they depend on have been set above them.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                'firstly set enable/edit/security/visible/default values/reset values etc for ALL controls.
                WFSV.IsSuppressEvents = True
                'If not previously initialised as a screen then set the default values and then initialise the screen

                If Not _cfg.IsInitialised Then
                    ' Every filter is cleared on the first initialisation only. On later refreshes
                    ' the user's selections survive the list reloads.
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .OwnerClientIDFilterComboBox.SelectedValue = Nothing
                    .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                    .StockLocationNameFilterTextBox.Value = Nothing
                    .SalesOrderID = Nothing
                    .FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
                    .FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
                    .ReturnReasonIDFilterComboBox.SelectedValue = Nothing
                    .ManufacturerIDFilterComboBox.SelectedValue = Nothing
                    .FailureCategoryIDFilterComboBox.SelectedValue = Nothing
                    .RepatAssetDecisionIDFilterComboBox.SelectedValue = Nothing
                    .AssetSerialNoFilterTextBox.Value = Nothing
                    .IsInStorageFilterCheckBox.IsChecked = False
                    .IsNotInStorageFilterCheckBox.IsChecked = False

                End If
                'load filter data
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, .IsMixedRepatStockCage, False, Nothing)
                ' The consignment client list just requested depends on IsMixedRepatStockCage,
                ' taken from the order that RefreshControls loaded.
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)

                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
                FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(
                    False,
                    True,
                    Nothing,
                    Nothing
                )

                If Not FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM)
                .OwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)
                'set defaults at load after refreshing
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The owner from the spawn parameters is applied only on the first
                    ' initialisation, and only after the owner list has been loaded into the
                    ' combo.
                    .OwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OwnerClientID
                End If
                ' The order's clients go into the filters before the grid loads, not only after it.
                _cfg.CustomMethods.PostRefresh()

                ' By this point PostRefresh has run after the consignment and owner lists were
                ' filled and before the remaining lists load. Anything it selects in those two
                ' combos is therefore in place when the service contract, model group and
                ' sales-order checks below read them.
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)

                .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)
                'set defaults at load after refreshing
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The asset type is set here, before the asset model lookup further down reads
                    ' it to decide whether models can be listed.
                    .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
                End If

                FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = APSV.DataLayer.WorkflowType.Get()
                If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM)

                .WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, WorkflowType.Fields.WORKFLOWTYPEID, WorkflowType.Fields.WORKFLOWTYPENAME)
                'set defaults at load after refreshing
                FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)

                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)
                'set defaults at load after refreshing
                'Initialize value of Location to the value from FilterAutoPopulateHandler if it is the first time the screen is initialised 
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' On the first initialisation without spawn values, the location is taken
                        ' from FilterAutoPopulateHelper. With spawn values, the combo keeps its
                        ' current value.
                        .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                    End If
                    ' On the first initialisation, whatever location is now selected, possibly
                    ' Nothing, is written back to the helper.
                    FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                End If

                FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = APSV.DataLayer.AssetMatchType.Get(True)
                If Not FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM)

                .FilterAssetMatchTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Data, AssetMatchType.Fields.ASSETMATCHTYPEID, AssetMatchType.Fields.ASSETMATCHTYPENAME)
                'set defaults at load after refreshing
                FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(Nothing, False, False, False, False, True, False, False)
                If Not FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM)

                .FilterAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)
                'set defaults at load after refreshing
                FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get(False)
                If Not FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM)

                .ReturnReasonIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONID, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)
                'set defaults at load after refreshing
                FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
                If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)

                .ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)
                'set defaults at load after refreshing
                FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(Nothing, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM)

                .FailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM.Data, FailureCategory_List.Fields.FAILURECATEGORYID, FailureCategory_List.Fields.FAILURECATEGORYNAME)
                'set defaults at load after refreshing
                FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM = APSV.DataLayer.RepatAssetDecision.Get(Nothing)
                If Not FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM)

                .RepatAssetDecisionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM.Data, RepatAssetDecision.Fields.REPATASSETDECISIONID, RepatAssetDecision.Fields.REPATASSETDECISIONNAME)
                'set defaults at load after refreshing
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsInStorageFilterCheckBox.IsChecked = False
                End If

                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotInStorageFilterCheckBox.IsChecked = False
                End If

                ' Asset models can only be listed for a chosen asset type. Without one, the model
                ' selection is cleared and the combo becomes read-only.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)

                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    ' The spawned asset model is applied after the model list for the selected
                    ' type has been loaded.
                    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                        .AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
                    End If
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
                Else
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' A service contract list needs both an asset type and a consignment client. If
                ' either is missing, the contract selection is cleared and made read-only.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)

                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)

                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
                Else
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' The sales-order selector button is enabled only once a consignment client is
                ' chosen.
                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
                Else
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                ' The model group query also passes the asset model and service contract
                ' selections. That is why this block runs after both of those have been loaded or
                ' cleared above; either one may be Nothing here.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(
                        .AssetModelIDFilterComboBox.SelectedValue,
                        .AssetTypeIDFilterComboBox.SelectedValue,
                        .ConsignmentClientIDFilterComboBox.SelectedValue,
                        False,
                        .OwnerClientIDFilterComboBox.SelectedValue,
                        .ServiceContractIDFilterComboBox.SelectedValue,
                        .WorkflowTypeIDFilterComboBox.SelectedValue
                    )
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)

                    .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.MODELGROUPID, ModelGroup_SimpleList.Fields.MODELGROUPNAME)

                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
                Else
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If


                ' Shows the chosen sales order's name now that the filter values are final.
                SalesOrderIDFilterSelector_SetDisplayValue()
                'final tidyup so that FilterPanel filters data is in sync
                WFSV.IsSuppressEvents = False
                ' The filter button is shown only while the filters are valid, and hidden
                ' otherwise.
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If
            End With
        End Sub

        ''' <summary>
        ''' Requires an asset type and at least one selected filter. A selected asset type already
        ''' satisfies Filters_IsSelected, so the result is True exactly when an asset type is
        ''' chosen.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields

                If Not .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return False

                If Not Filters_IsSelected() Then Return False
                Return True
            End With

        End Function

        ''' <summary>
        ''' Returns True at the first filter found with a value, checked in the order listed. A text
        ''' box whose Value is an empty string rather than Nothing counts as selected, and a check
        ''' box counts only when IsChecked is True.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            With _cfg.Fields
                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AssetModelIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ServiceContractIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ModelGroupIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .HandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .StockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
                If .SalesOrderID IsNot Nothing Then Return True
                If .FilterAssetMatchTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .FilterAssetStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ReturnReasonIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ManufacturerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .FailureCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .RepatAssetDecisionIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .AssetSerialNoFilterTextBox.Value IsNot Nothing Then Return True
                ' An unset (Nothing) IsChecked does not compare as True, so it does not count as
                ' selected.
                If .IsInStorageFilterCheckBox.IsChecked = True Then Return True
                If .IsNotInStorageFilterCheckBox.IsChecked = True Then Return True
                Return False
            End With
        End Function


        ''' <summary>
        ''' Turns the stored SalesOrderID into the display text of its selector. The text is the
        ''' full name from the first row of the search result, or Nothing when there is no ID or no
        ''' matching order. A failed search throws a ScreenDataException.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .SalesOrderID IsNot Nothing Then
                    Dim ItemKeyCache As CacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)
                    If Not ItemKeyCache.Success Then Throw New ScreenDataException(ItemKeyCache)
                    ' An ID that matches no sales order clears the display instead of failing.
                    If Not ItemKeyCache.IsEmpty Then
                        .SalesOrderIDFilterSelector.Value = ItemKeyCache.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SALESORDERFULLNAME)
                    Else
                        .SalesOrderIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SalesOrderIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns the subtitle that RefreshControls read from the order. It is Nothing while no
        ''' order is loaded.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            With _cfg.Fields
                Return .SubtitleText
            End With
        End Function

        ''' <summary>
        ''' Passes each changed, non-deleted grid row to the custom save method and records each
        ''' failure in the grid's ErrorData for the next refresh to merge back. When the grid is not
        ''' dirty, nothing is saved, the counts are not reset, and the grid's current IsSuccess is
        ''' returned.
        ''' </summary>
        Public Function SalesOrderLine_DispatchApprovalGrid_Save() As Boolean
            With _cfg.Fields
                If .SalesOrderLine_DispatchApprovalGrid.IsDirty Then

                    ' The success and error counts start again from zero for this pass.
                    .SalesOrderLine_DispatchApprovalGrid.ResetCounts()

                    'get amended rows only.
                    For Each changedRow As DataRow In From row In .SalesOrderLine_DispatchApprovalGrid.Data
                                                          Where row.Field(Of Boolean?)(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                                                                Not row.Field(Of Boolean?)(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row
                        'does this row need saving
                        'has the row changed
                        'Is the row NOT marked for deletion
                        Dim result As ProcResult = _cfg.CustomMethods.SalesOrderLine_DispatchApprovalGrid_GridSave(changedRow)
                        ' A row whose HasChanged or IsDeleted value is null is left out of the
                        ' loop, because a null condition counts as False. The defaults added at
                        ' refresh keep both columns non-null.
                        If Not result.Success Then

                            'write to log unless it is a validation error
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                            'flag user with error
                            changedRow.SetField(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
                            ' The error text and flag are set on the grid row first so that the
                            ' copy below carries them. The next refresh then shows them on the
                            ' restored row.
                            changedRow.SetField(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            'create error table if it does not exist
                            If .SalesOrderLine_DispatchApprovalGrid.ErrorData Is Nothing Then .SalesOrderLine_DispatchApprovalGrid.ErrorData = .SalesOrderLine_DispatchApprovalGrid.Data.Clone

                            ' The error table is a schema-only Clone of the grid data, created
                            ' just above if it does not already exist. ImportRow copies the failed
                            ' row's values and row state into it.
                            .SalesOrderLine_DispatchApprovalGrid.ErrorData.ImportRow(changedRow)

                            ' Counts this row as a failure, together with its entry in the error
                            ' table.
                            .SalesOrderLine_DispatchApprovalGrid.ErrorCount += 1
                        Else
                            'only update the success count after the error table has been created.
                            .SalesOrderLine_DispatchApprovalGrid.SuccessCount += 1
                        End If
                    Next

                End If
                ' Returns the grid's own IsSuccess, which is what the caller receives whether or
                ' not any rows were saved.
                Return .SalesOrderLine_DispatchApprovalGrid.IsSuccess
            End With
        End Function


    End Class

End Namespace
