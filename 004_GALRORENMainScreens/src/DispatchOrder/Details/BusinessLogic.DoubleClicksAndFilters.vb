' Double-clicking a row on the dispatch order detail screen's grids, changing its tab filters and
' editing two header fields are all handled here. Each double-click handler reads the permission
' state of one action button in its grid. If a click would be allowed, it forwards the row to that
' grid's ButtonClick handler with the button's key, so the double-click takes the button's path.
' Filter handlers raise TabFilterEventTally, drop the grid's cached data, then lower the tally
' before calling the tab's RefreshGrids and RefreshState. Every handler with a Try block sends
' failures to _cfg.SetAbortAndClose, and its Finally calls MainForm.ScreenCriticalError once the
' abort flag is set.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace DispatchOrder.Details
Partial Public Class BusinessLogic

    Friend Sub DispatchOrderAssetTypeGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        Dim CF = _cfg.Fields
        ' The edit button's permission decides the outcome: FullAccess always passes, and ViewOnly
        ' passes only when the button is neither a data action nor modal. For example, ViewOnly
        ' with IsDataAction True does nothing, while ViewOnly with both flags False still opens
        ' the row. Any other permission type ignores the double-click.
        If Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess OrElse
            (Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly AndAlso
             Not Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.IsDataAction AndAlso
             Not Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.IsModal) Then
            ' The row and sender go to the grid's ButtonClick handler with the edit button's key,
            ' so this handler adds no behaviour of its own.
            DispatchOrderAssetTypeGrid_ButtonClick(sender, "DISPATCHORDERASSETTYPEGRID_EDITDISPATCHORDERASSETTYPEBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other grids, permission here is read from the first item of the grid's dropdown
    ''' button rather than from a plain column button.
    ''' </summary>
    Friend Sub SalesOrderLineGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        Dim CF = _cfg.Fields
        If Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess OrElse
            (Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly AndAlso
             Not Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso
             Not Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then
            ' The key passed is the edit asset button key, and that key decides what
            ' SalesOrderLineGrid_ButtonClick does with the row.
            SalesOrderLineGrid_ButtonClick(sender, "SALESORDERLINEGRID_EDITASSETBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' The same permission rule applies to the stock cage grid, gated on its edit button.
    ''' </summary>
    Friend Sub DispatchOrderStockLocation_StockCageGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        Dim CF = _cfg.Fields
        If Fields.DispatchOrderStockLocation_StockCageGrid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess OrElse
            (Fields.DispatchOrderStockLocation_StockCageGrid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly AndAlso
             Not Fields.DispatchOrderStockLocation_StockCageGrid_Columns.EditStockLocation_StockCageButton.IsDataAction AndAlso
             Not Fields.DispatchOrderStockLocation_StockCageGrid_Columns.EditStockLocation_StockCageButton.ControlPermissions.IsModal) Then
            DispatchOrderStockLocation_StockCageGrid_ButtonClick(sender, "DISPATCHORDERSTOCKLOCATION_STOCKCAGEGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' The same permission rule applies to the dispatch pallet grid, gated on its edit button.
    ''' </summary>
    Friend Sub StockLocation_DispatchPalletGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        Dim CF = _cfg.Fields
        If Fields.StockLocation_DispatchPalletGrid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess OrElse
            (Fields.StockLocation_DispatchPalletGrid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly AndAlso
             Not Fields.StockLocation_DispatchPalletGrid_Columns.EditStockLocation_DispatchPalletButton.IsDataAction AndAlso
             Not Fields.StockLocation_DispatchPalletGrid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.IsModal) Then
            StockLocation_DispatchPalletGrid_ButtonClick(sender, "STOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' The same permission rule applies to the dispatch load grid, gated on its edit button.
    ''' </summary>
    Friend Sub DispatchLoadOrderGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        Dim CF = _cfg.Fields
        If Fields.DispatchLoadOrderGrid_Columns.EditDispatchLoadButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess OrElse
            (Fields.DispatchLoadOrderGrid_Columns.EditDispatchLoadButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly AndAlso
             Not Fields.DispatchLoadOrderGrid_Columns.EditDispatchLoadButton.IsDataAction AndAlso
             Not Fields.DispatchLoadOrderGrid_Columns.EditDispatchLoadButton.ControlPermissions.IsModal) Then
            DispatchLoadOrderGrid_ButtonClick(sender, "DISPATCHLOADORDERGRID_EDITDISPATCHLOADBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' On the file grid, the double-click follows the view file button, so a ViewOnly user can open
    ''' files as long as that button is not a data action and not modal.
    ''' </summary>
    Friend Sub DispatchOrderFileGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        Dim CF = _cfg.Fields
        If Fields.DispatchOrderFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess OrElse
            (Fields.DispatchOrderFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly AndAlso
             Not Fields.DispatchOrderFileGrid_Columns.ViewFileButton.IsDataAction AndAlso
             Not Fields.DispatchOrderFileGrid_Columns.ViewFileButton.ControlPermissions.IsModal) Then
            DispatchOrderFileGrid_ButtonClick(sender, "DISPATCHORDERFILEGRID_VIEWFILEBUTTON", row)
        End If
    End Sub

#Region " Filters "

    ''' <summary>
    ''' A dispatch approved status filter change needs no dependent combo, so the handler only
    ''' invalidates and reloads the sales order line grid.
    ''' </summary>
    Public Sub SalesOrderLine_DispatchApprovedStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' The increment holds off RefreshGrids work while the grid's data is being reset.
                _cfg.TabFilterEventTally.Increment() 'Dont Run Code In RefreshTabGrids when loading the filters

                'We need to force the cachedatabind to pick up the change 
                SalesOrderLineGrid_DATA.CacheItem = Nothing

                ' The decrement has to come before the refresh call, or the refresh below would
                ' still see the raised tally.
                _cfg.TabFilterEventTally.Decrement() 'Allow Code Again
                ' The cache item was cleared above, so this refresh rebuilds the grid with the new
                ' filter value.
                _cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)

                'Refresh Controls and Main Screen Permissions
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
            ' A ScreenDataException carries its own parameter text and user-facing message, which
            ' go to the abort routine separately from the general case below.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The screen is torn down only after one of the catch blocks has set the abort flag; a
            ' successful run leaves the screen open.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' The asset type filter drives the asset model filter: choosing a type reloads the model list
    ''' for that type, and clearing it empties and locks the model combo.
    ''' </summary>
    Public Sub SalesOrderLine_AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment() 'Dont Run Code In RefreshTabGrids when loading the filters

                ' The model selection is reset first, because a model chosen for the old type may
                ' not belong to the new one. If this raises the model combo's change handler, that
                ' handler's increment and decrement leave the tally at 1, so its refresh call runs
                ' while this handler still holds the tally.
                .SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = Nothing
                If .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The model list for the selected type is fetched from the data layer and kept
                    ' in the tab's filter cache.
                    TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM = APSV.DataLayer _
                        .AssetModel_SimpleList _
                        .Get(Nothing, .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue, False)
                    ' A failed fetch becomes a ScreenDataException, which the catch below turns
                    ' into an abort-and-close.
                    If Not TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM, False, False)

                    ' Events are suppressed while Initialize fills the combo, so loading the items
                    ' does not fire selection change handlers.
                    WFSV.IsSuppressEvents = True
                    .SalesOrderLine_AssetModelIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM. _
                                                           Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    WFSV.IsSuppressEvents = False
                    ' The dependency permission turns the model combo on only while an asset type
                    ' is chosen.
                    .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    ' With no type chosen there is no model list to show, so the combo is emptied
                    ' and set to ViewOnly, leaving it visible but not editable.
                    .SalesOrderLine_AssetModelIDFilterComboBox.Clear()
                    .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly
                End If

                'We need to force the cachedatabind to pick up the change 
                SalesOrderLineGrid_DATA.CacheItem = Nothing

                _cfg.TabFilterEventTally.Decrement() 'Allow Code Again
                ' The grid reloads once after both the type and the model filters have settled.
                _cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)

                'Refresh Controls and Main Screen Permissions
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' An asset model filter change reloads the sales order line grid. When it is raised from
    ''' inside the asset type handler, the outer tally is still held during this refresh.
    ''' </summary>
    Public Sub SalesOrderLine_AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment() 'Dont Run Code In RefreshTabGrids when loading the filters

                'We need to force the cachedatabind to pick up the change 
                SalesOrderLineGrid_DATA.CacheItem = Nothing

                _cfg.TabFilterEventTally.Decrement() 'Allow Code Again
                _cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)

                'Refresh Controls and Main Screen Permissions
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#Region " DispatchOrderStockLocation_StockCage Filters "

    ''' <summary>
    ''' A location filter change on the stock cage tab also records the chosen location on the
    ''' shared FilterAutoPopulateHelper before the grid reloads.
    ''' </summary>
    Public Sub DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment() 'Dont Run Code In RefreshTabGrids when loading the filters

                'Fill Helper For Filters
                GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = .DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue

                'We need to force the cachedatabind to pick up the change 
                DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem = Nothing

                _cfg.TabFilterEventTally.Decrement() 'Allow Code Again
                _cfg.BusinessLogic.RefreshGrids_DispatchOrderStockLocation_StockCageTab(sender, e)

                'Refresh Controls and Main Screen Permissions
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Toggling the current dispatch order asset checkbox just invalidates and reloads the stock
    ''' cage grid.
    ''' </summary>
    Public Sub DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment() 'Dont Run Code In RefreshTabGrids when loading the filters

                'We need to force the cachedatabind to pick up the change 
                DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem = Nothing

                _cfg.TabFilterEventTally.Decrement() 'Allow Code Again
                _cfg.BusinessLogic.RefreshGrids_DispatchOrderStockLocation_StockCageTab(sender, e)

                'Refresh Controls and Main Screen Permissions
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The dispatch pallet tab's location filter follows the same pattern, writing the chosen
    ''' location into the same shared helper property that the stock cage location filter uses.
    ''' </summary>
    Public Sub StockLocation_DispatchPallet_LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment() 'Dont Run Code In RefreshTabGrids when loading the filters

                'Fill Helper For Filters
                GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = .StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue

                'We need to force the cachedatabind to pick up the change 
                StockLocation_DispatchPalletGrid_DATA.CacheItem = Nothing

                _cfg.TabFilterEventTally.Decrement() 'Allow Code Again
                _cfg.BusinessLogic.RefreshGrids_StockLocation_DispatchPalletTab(sender, e)

                'Refresh Controls and Main Screen Permissions
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' A dispatch load filter change reloads the dispatch pallet grid without touching the shared
    ''' helper.
    ''' </summary>
    Public Sub StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment() 'Dont Run Code In RefreshTabGrids when loading the filters

                'We need to force the cachedatabind to pick up the change 
                StockLocation_DispatchPalletGrid_DATA.CacheItem = Nothing

                _cfg.TabFilterEventTally.Decrement() 'Allow Code Again
                _cfg.BusinessLogic.RefreshGrids_StockLocation_DispatchPalletTab(sender, e)

                'Refresh Controls and Main Screen Permissions
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The address combo depends on both the selected client and the dispatch order ID, so a change
    ''' to the ID reloads the address list. No tally or RefreshState call is made here.
    ''' </summary>
    Public Sub DispatchOrderID_TextChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' The address is reset first, because an address chosen for the previous order may
                ' not be in the new list.
                .DispatchToAddressIDComboBox.SelectedValue = Nothing
                ' Without a client there is nothing to look up, so the combo is set to ViewOnly
                ' and keeps its current items.
                If .DispatchToClientIDComboBox.SelectedValue IsNot Nothing Then
                    .DispatchToAddressIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                    ' Addresses are fetched for the client and dispatch order pair, and the result
                    ' is cached in SCREENDATA for the combo.
                    SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM = APSV.DataLayer _
                        .Address_ByDispatchOrderID _
                        .Get(.DispatchToClientIDComboBox.SelectedValue, .DispatchOrderID)
                    ' A failed address fetch aborts the screen through the ScreenDataException
                    ' catch.
                    If Not SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM, False, False)
                    ' Event suppression keeps the combo's Initialize from firing its change
                    ' handlers while items are loaded.
                    WFSV.IsSuppressEvents = True
                    .DispatchToAddressIDComboBox.Initialize(SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM. _
                                                           Data, DAL.Silos.Address_ByDispatchOrderID.Fields.ADDRESSID, DAL.Silos.Address_ByDispatchOrderID.Fields.SHORTADDRESSTEXT)
                    WFSV.IsSuppressEvents = False
                Else
                    .DispatchToAddressIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly
                End If
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Any edit to the client PO reference marks the screen's data as changed and recomputes
    ''' control permissions.
    ''' </summary>
    Public Sub ClientPORefTextBox_TextChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                ' setting the DataBinder.IsDirty to True will cause the OK / Update button to be turned on.
                _cfg.DataBinder.IsDirty = True

                ' Permissions are refreshed with the Change interaction type, so controls can
                ' react to the now-dirty state.
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Change, Nothing)


            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

End Class
End Namespace
