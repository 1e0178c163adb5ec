' Handles user input for a list screen of sales order lines filtered by foreign asset decision:
' keyboard shortcuts, the filter panel, grid loading and opening an asset from a grid row. Every
' handler works through the configuration object passed to the constructor. That object holds the
' fields, the data binder, the spawn parameters and the flags IsInitialised, IsFilterButtonClicked
' and IsAbortAndClose. Changing any filter re-checks whether the Filter button may be used,
' discards the cached grid item and, once the screen is initialised, hides the content panel until
' Filter is pressed again; Filter and Clear then call the configuration's Refresh. Two filter
' pairs cascade: the consignment client choice reloads the service contract list, and the asset
' type choice reloads the asset model list.
Imports RalnoRo.WinForms.Base.App

Namespace SalesOrderLine_ForeignAssetDecisionReview.List
    ''' <summary>
    ''' Keeps no screen state of its own; everything it reads or changes, including the abort flag
    ''' used by the error paths, lives on the configuration given to the constructor.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Assigned once in the constructor and used by every handler, including the Catch and
        ''' Finally blocks, so a Nothing configuration would make even error reporting fail.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Each handled shortcut ends with Exit Sub, so at most one branch acts per key press, and
        ''' keys that match no branch fall through with no effect.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' F11 returns at once, so this handler never acts on it.
                    If e.KeyCode = System.Windows.Forms.Keys.F11 Then Exit Sub

                    ' In Visual Basic the comparison binds tighter than And, so this reads as Alt
                    ' held and the key being C; that combination is also ignored.
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then Exit Sub

                    ' F4 chooses the button by the current panel state: a zero-width expanded
                    ' filter column means the panel is collapsed, so Expand is highlighted; any
                    ' other width highlights Collapse.
                    If e.KeyCode = System.Windows.Forms.Keys.F4 Then
                        If MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    ' Alt+F runs the filter only when the Filter button's current permission is
                    ' Edit, which the filter change handlers set only while the data binder
                    ' reports the filters as valid; otherwise the key is consumed with no effect.
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' The call goes through the configuration's BusinessLogic reference
                            ' and passes Nothing for sender and args, which is safe because
                            ' FilterButton_Click reads neither.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' Alt+L mirrors Alt+F for the Clear button, with the same Edit permission
                    ' check, and ClearFilterButton_Click also ignores both arguments.
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                ' A ScreenDataException brings its own message, parameter text and user message,
                ' which are passed on with the source location and method name so the screen can
                ' report where it failed.
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                ' Any other exception is recorded with only the exception object and the same
                ' location details.
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "KeyDown")
            Finally
                ' Runs on every exit path and tests the configuration flag rather than a local
                ' result, so an abort already flagged on the configuration also sends the screen
                ' to the critical error path here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Prepares the grid tab: the grid is set up on first use, then its data is reloaded only
        ''' when one of three conditions calls for it.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)
            ' Initialise runs once; later calls skip it because the grid then reports itself
            ' initialised.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' On first display IsInitialised is False, so the grid loads whatever the other tests
            ' say; after that a reload happens only when the grid reports itself dirty or the grid
            ' data reports itself invalid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' After a load the grid's dependency permission is raised to Edit; if no reload
                ' was needed the permission is left as it was.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
            End If
        End Sub


        ''' <summary>
        ''' Dispatches grid button clicks by name; only the edit-asset button is handled, and any
        ''' other name falls through with no effect.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITASSETBUTTON"
                        ' The asset screen opens only when the row's sales order line value is
                        ' present, and the asset ID from the same row is passed as the spawn
                        ' parameter for the details screen.
                        If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
                            MainForm.OpenScreen(GetType(Main.Screens.Asset.Details.Configuration), New Main.Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.Grid_Columns.AssetID)}, False)
                        End If
                End Select
            End With
        End Sub


        ''' <summary>
        ''' Makes a double-click act like the edit-asset button, subject to that button's
        ''' permissions.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' The double-click is allowed when the button's permission is Edit, or when it is
                ' Select and the button is neither a data action nor modal; with View or any other
                ' permission the double-click does nothing.
                If Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit OrElse
                        (Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select AndAlso Not Fields.Grid_Columns.EditAssetButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditAssetButton.ControlPermissions.IsModal) Then
                    ' Reuses the button path, so this name string must stay equal to the Case
                    ' label in Grid_ButtonClick or the double-click would silently do nothing.
                    Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Runs the search with the current filter values.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                ' The cached grid item is cleared before Refresh so the refresh cannot reuse
                ' results fetched under earlier filter values.
                Grid_DATA.CacheItem = Nothing
                ' Marked True before Refresh; each filter change handler sets it back to False
                ' once the screen is initialised.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub


        ''' <summary>
        ''' Resets every filter to empty and refreshes the screen with no filter applied.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Replaces the spawn parameters with a fresh default instance, so values the
                ' screen held before the clear are not carried into the refresh.
                _cfg.SpawnParameters = New SpawnParameters()
                ' Each parent combo is cleared before its dependent one: consignment client before
                ' service contract, and asset type before asset model.
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .ForeignAssetDecisionIDFilterComboBox.SelectedValue = Nothing
                .ForeignAssetDecisionByUIDFilterComboBox.SelectedValue = Nothing
                .ForeignAssetDecisionDateFilterDatePicker.Value = Nothing
                ' The check box is unchecked rather than set to Nothing, so the cleared state is
                ' False, not empty.
                .IsLastForeignAssetDecisionFilterCheckBox.IsChecked = False
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                .AssetStatusIDFilterComboBox.SelectedValue = Nothing
                .AssetSerialNoFilterTextBox.Value = Nothing
                ' Set False before Refresh, the opposite of FilterButton_Click, so the refresh
                ' runs as if Filter had not been pressed.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub


        ''' <summary>
        ''' Collapses the filter panel and moves keyboard focus into the content area.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
            MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus moves forward from the first control of the content panel; indexing
            ' Controls(0) requires that panel to hold at least one control.
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub


        ''' <summary>
        ''' Expands the filter panel, then puts focus on the first filter so the user can type
        ''' straight away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
            MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub


        ''' <summary>
        ''' Reacts to a new consignment client: updates the Filter button state, reloads the
        ''' dependent service contract list and invalidates the shown results.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Every filter handler starts with this check: Filter is usable (Edit) only
                    ' while the data binder says the filters are valid, and is otherwise shown
                    ' read-only (View).
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    ' The service contract choice is reset before its list changes, so a contract
                    ' from the previous client cannot stay selected.
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' The list is fetched for the chosen client with the remaining arguments
                        ' fixed; the result is kept in the filter panel data as well as bound to
                        ' the combo.
                        FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = DataLayer.ServiceContract_SimpleList.Get(.ConsignmentClientIDFilterComboBox.SelectedValue, Nothing, Nothing, Nothing, False, False, False, False)
                        ' A failed fetch becomes a ScreenDataException, which the Catch below
                        ' turns into an abort and critical screen error rather than a partly
                        ' filled combo.
                        If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
                        ' The suppress-events setting is switched on only for the duration of
                        ' Initialize and switched off right after, around the reload of the
                        ' combo's items.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        ' With a client chosen, the service contract combo becomes editable; with
                        ' none, its list is cleared and its dependency permission drops to Select.
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
                    Else
                        .ServiceContractIDFilterComboBox.Clear()
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Select
                    End If

                    ' The cached grid item is cleared so the next load cannot reuse results
                    ' fetched under the old filter values.
                    Grid_DATA.CacheItem = Nothing
                    ' While the screen is still starting up, IsInitialised is False, so the
                    ' content panel stays as it is; after that, any filter change hides the
                    ' results until Filter is pressed again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Same pattern as the consignment client handler, but the dependent list is the asset
        ''' models of the chosen asset type.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Asset models are fetched by type only: the first argument is left as
                        ' Nothing and the last is False.
                        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
                    Else
                        ' With no asset type chosen, the model list is emptied and its dependency
                        ' permission drops to Select.
                        .AssetModelIDFilterComboBox.Clear()
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Select
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' This filter has no dependent combo, so only the shared steps run: Filter button state,
        ''' cache clearing and hiding the results.
        ''' </summary>
        Public Sub ForeignAssetDecisionIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ForeignAssetDecisionIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ForeignAssetDecisionIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Shared steps only; no dependent list is reloaded for this filter.
        ''' </summary>
        Public Sub ForeignAssetDecisionByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ForeignAssetDecisionByUIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ForeignAssetDecisionByUIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Fires on each date change; the range check against the picker's limits happens
        ''' separately when focus leaves the picker.
        ''' </summary>
        Public Sub ForeignAssetDecisionDateFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ForeignAssetDecisionDateFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ForeignAssetDecisionDateFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' The check box state feeds the same validity check and cache reset as the other filters.
        ''' </summary>
        Public Sub IsLastForeignAssetDecisionFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "IsLastForeignAssetDecisionFilterCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "IsLastForeignAssetDecisionFilterCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Shared steps only; this combo is itself the dependent of the asset type filter.
        ''' </summary>
        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Besides the shared steps, the selected location is written to a shared helper.
        ''' </summary>
        Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    ' Stores the selected location in FilterAutoPopulateHelper.LocationID, which
                    ' becomes Nothing when the combo is cleared.
                    Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Shared steps only; this combo is itself the dependent of the consignment client filter.
        ''' </summary>
        Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Shared steps only, like the other filters with no dependents.
        ''' </summary>
        Public Sub AssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetStatusIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetStatusIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Runs on each text change, so the Filter button state and cache reset follow every
        ''' keystroke in the serial number box.
        ''' </summary>
        Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch SDX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(SDX, SDX.Message, SDX.ParameterText, SDX.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionReview\SalesOrderLine_ForeignAssetDecisionReview.List\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Checks the entered decision date against the picker's own limits when focus leaves it,
        ''' warning the user and clearing a value that falls outside.
        ''' </summary>
        Public Sub ForeignAssetDecisionDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                ' A date one day before MinValue shows the message with MinValue formatted as
                ' day/month/year and then blanks the picker; a date equal to MinValue passes.
                If .ForeignAssetDecisionDateFilterDatePicker.Value IsNot Nothing AndAlso .ForeignAssetDecisionDateFilterDatePicker.Value < .ForeignAssetDecisionDateFilterDatePicker.MinValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Foreign Decision Date' cannot be before {0:dd/MM/yyyy}", .ForeignAssetDecisionDateFilterDatePicker.MinValue), False)
                    .ForeignAssetDecisionDateFilterDatePicker.Value = Nothing
                End If

                ' Runs after the lower-bound check; if that check already blanked the value, the
                ' IsNot Nothing test skips this one, so at most one message is shown.
                If .ForeignAssetDecisionDateFilterDatePicker.Value IsNot Nothing AndAlso .ForeignAssetDecisionDateFilterDatePicker.Value > .ForeignAssetDecisionDateFilterDatePicker.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Foreign Decision Date' cannot be after {0:dd/MM/yyyy}", .ForeignAssetDecisionDateFilterDatePicker.MaxValue), False)
                    .ForeignAssetDecisionDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub


    End Class
End Namespace
