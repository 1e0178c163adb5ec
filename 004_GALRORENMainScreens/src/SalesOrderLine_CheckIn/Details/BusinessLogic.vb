' Drives a sales order line check-in details screen: it handles its buttons, keyboard shortcuts,
' grid row actions and filter panel, and works out which controls are enabled. Every method works
' through the shared Configuration in _cfg, reading its Fields, DataBinder, BusinessLogic and
' CustomMethods. Action buttons hand their work to CustomMethods and show any message it returns,
' while filter changes clear the cached grid data, hide the content panel and recalculate control
' state. GetState takes a snapshot of the screen's flags, and RefreshState and RefreshState_Grid
' turn it into permissions in a fixed reset, set, apply order. Failures in state and filter code
' end in SetAbortAndClose and ScreenCriticalError, but custom method failures are only logged.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_CheckIn.Details
    ''' <summary>
    ''' Holds no screen data of its own apart from the last computed State; everything else is read
    ''' from or written to the Configuration passed in.
    ''' </summary>
    Public Class BusinessLogic

#Region " Properties "
        ''' <summary>
        ''' Shared screen configuration, giving access to fields, data binding, custom hooks and the
        ''' abort/close flags that every handler here uses.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot from the most recent RefreshState call; RefreshState writes it through the
        ''' auto-property's backing field _currentState because the property is ReadOnly.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Only stores the configuration; nothing is read from it until an event handler runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region " Control Event Handlers "

#Region " Button Event Handlers "

        ''' <summary>
        ''' Opens the check-in editor as a modal dialog and reacts to how it was closed: any result
        ''' other than Cancel runs the custom post-navigation hook with the dialog's returned
        ''' fields, and Cancel sends focus back to the first filter.
        ''' </summary>
        Public Sub ADDSALESORDERLINE_CHECKINBUTTON_Click(sender As System.Object, e As System.EventArgs)
            Dim fields = _cfg.Fields
            ' The spawn parameters copy the screen's current delivery pallet location and the four
            ' sales order mode flags, so the editor opens in the mode the screen is showing at the
            ' moment of the click.
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration),
                New Editor.SpawnParameters With {
                    .DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
                    .SalesOrderMode_IsDisposalCheckInAndDestroy = _cfg.Fields.IsDisposalCheckInAndDestroy,
                    .SalesOrderMode_IsGasRegulatorCheckIn = _cfg.Fields.IsGasRegulatorCheckIn,
                    .SalesOrderMode_IsNotCheckInPhotoReq = _cfg.Fields.IsNotCheckInPhotoReq,
                    .SalesOrderMode_IsTriageCheckInAndProcess = _cfg.Fields.IsTriageCheckInAndProcess
                 })
            If result.Result <> DialogResult.Cancel Then

                Try
                    ' The hook's result is kept on the configuration as well as shown here, so
                    ' other code can read the last custom method outcome.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ADDSALESORDERLINE_CHECKINBUTTON_PostNav(sender, e, result.Fields)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                Catch ex As Exception
                    ' A failing hook is logged and the handler stops; the screen stays open
                    ' because the abort/close path is not used here.
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try
            End If
            ' Only the Cancel path moves focus back to the filters; after a successful save, focus
            ' is left where the post-navigation hook puts it.
            If result.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Has no built-in behaviour: the pallet check-in is done entirely by the custom method,
        ''' and this handler only shows its message or logs its exception.
        ''' </summary>
        Public Sub StockLocation_DeliveryPalletCheckInButton_Click(sender As System.Object, e As System.EventArgs)
            Dim fields = _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocation_DeliveryPalletCheckInButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' Passes the triage mode update to the custom method and shows its message; whether the
        ''' button can be clicked at all is decided in RefreshState.
        ''' </summary>
        Public Sub UpdateSalesOrderMode_IsTriageCheckInAndProcessButton_Click(sender As System.Object, e As System.EventArgs)
            Dim fields = _cfg.Fields

            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateSalesOrderMode_IsTriageCheckInAndProcessButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' Passes the disposal mode update to the custom method; any exception is logged and the
        ''' screen stays open.
        ''' </summary>
        Public Sub UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton_Click(sender As System.Object, e As System.EventArgs)
            Dim fields = _cfg.Fields

            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' Passes the photo requirement mode update to the custom method and shows any message it
        ''' returns.
        ''' </summary>
        Public Sub UpdateSalesOrderMode_IsNotCheckInPhotoReqButton_Click(sender As System.Object, e As System.EventArgs)
            Dim fields = _cfg.Fields

            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateSalesOrderMode_IsNotCheckInPhotoReqButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' Passes the gas regulator mode update to the custom method; like the other mode buttons,
        ''' it is disabled by RefreshState when the order is already checked in.
        ''' </summary>
        Public Sub UpdateSalesOrderMode_IsGasRegulatorCheckInButton_Click(sender As System.Object, e As System.EventArgs)
            Dim fields = _cfg.Fields

            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateSalesOrderMode_IsGasRegulatorCheckInButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

        End Sub

#End Region

#Region " KeyDown Event Handler "

        ''' <summary>
        ''' Handles screen shortcuts first, then always passes the key to the custom KeyDown hook,
        ''' even after a built-in shortcut has run or the screen has been flagged to abort.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    Select Case True
                        ' F11 and Alt+C are matched but do nothing, so Select Case True stops at
                        ' them and no later case is tried for those keys.
                        Case e.KeyCode = Keys.F11

                        Case e.Alt And e.KeyCode = Keys.C

                        Case e.KeyCode = Keys.F4
                            ' F4 highlights the button that would change the filter panel: when
                            ' the expanded filter column has width 0 the panel is collapsed, so
                            ' Expand is highlighted, otherwise Collapse is.
                            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                                _cfg.Fields.FilterPanelExpandButton.Highlight()
                            Else
                                _cfg.Fields.FilterPanelCollapseButton.Highlight()
                            End If

                        Case e.Alt And e.KeyCode = Keys.F
                            ' Alt+F behaves like a click only when the Filter button is currently
                            ' enabled, so the shortcut cannot bypass the permissions set by the
                            ' filter change handlers.
                            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .Fields.FilterPanelFilterButton.Select()
                                ' Called through _cfg.BusinessLogic with Nothing arguments;
                                ' FilterButton_Click does not read sender or e, so this is safe to
                                ' do.
                                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If

                        Case e.Alt And e.KeyCode = Keys.L
                            ' Alt+L follows the same pattern for the Clear button: it selects the
                            ' button first so focus matches a real click, then runs the clear
                            ' logic.
                            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .Fields.FilterPanelClearButton.Select()
                                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If

                    End Select
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its message, parameter text and user message on to
                ' the abort; any other exception aborts without them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' The Finally runs after either catch, so a flagged abort always ends in
                ' ScreenCriticalError before the handler leaves this block.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

            ' Guarded separately so a failing custom key handler is only logged and cannot trigger
            ' the abort/close path.
            Try
                _cfg.CustomMethods.KeyDown(e)

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)

            End Try
        End Sub

#End Region

#Region " Tab Event Handlers "

        ''' <summary>
        ''' Tab refresh order matters: the grid is created lazily on first use, its button state is
        ''' applied, and data is reloaded only when the screen is not yet initialised, the grid is
        ''' dirty or the cached grid data is no longer valid.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As System.Object, e As System.EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            _cfg.BusinessLogic.RefreshState_Grid()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' After a reload the grid's dependency permission is set to Enabled, so a grid
                ' that depended on the data load becomes usable.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Applies row-button state for the grid: the edit stock location button is reset to
        ''' default and then disabled when the delivery pallet location differs.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim state As State = GetState()

                    'set to default
                    .Grid.ControlPermissions.ResetState()

                    ' The reset must come before the state rule, so a Disabled left from an
                    ' earlier refresh is cleared when the location no longer differs.
                    Fields.Grid_Columns.EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ResetState()

                    'set state - this ensures that the base class is set to default before the derived class
                    If state.IsDifferentDeliveryPalletLocation Then
                        Fields.Grid_Columns.EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    'apply permissions and send events
                    Fields.Grid_Columns.EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " Grid Event Handlers"

        ''' <summary>
        ''' Dispatches by the clicked column's button name; rows without a SalesOrderLineID are
        ''' ignored for both buttons, and unknown button names do nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Global.RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim fields = _cfg.Fields
            Select Case buttonName
                Case Fields.Grid_Columns.EditSalesOrderLine_StockLayerStockLocationIDButton.Name
                    If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
                        ' Opens the stock location editor as a modal dialog that closes on save,
                        ' then refreshes the whole screen whether or not anything was saved.
                        App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_StockLayerStockLocationID.Editor.Configuration),
                            New Screens.SalesOrderLine_StockLayerStockLocationID.Editor.SpawnParameters With {
                                .IsCloseOnSave = True,
                                .SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                             })
                        _cfg.Refresh()

                    End If


                Case Fields.Grid_Columns.ViewAssetServiceItemButton.Name
                    If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
                        ' Opens the asset service item details screen for the row's sales order
                        ' line instead of a dialog, and this screen is not refreshed afterwards.
                        App.MainForm.OpenScreen(GetType(Screens.AssetServiceItem.Details.Configuration),
                           New Screens.AssetServiceItem.Details.SpawnParameters With {
                               .SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)
                            }, False)


                    End If

            End Select

        End Sub


        ''' <summary>
        ''' Double-clicking a row runs the view action only when the view button could be clicked:
        ''' it is Enabled, or EnabledButDisabledForData while the button is not a data action and
        ''' not modal; the row's CanBeProcessed value must also convert to True.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As Global.RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim fields = _cfg.Fields
            If (Fields.Grid_Columns.ViewAssetServiceItemButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                OrElse (Fields.Grid_Columns.ViewAssetServiceItemButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledButDisabledForData _
                        AndAlso Not Fields.Grid_Columns.ViewAssetServiceItemButton.IsDataAction _
                        AndAlso Not Fields.Grid_Columns.ViewAssetServiceItemButton.ControlPermissions.IsModal)) _
                AndAlso row.Value(Fields.Grid_Columns.CanBeProcessed) Then
                ' Goes through Grid_ButtonClick so the double-click and the button share the same
                ' SalesOrderLineID check and navigation.
                Grid_ButtonClick(sender, Fields.Grid_Columns.ViewAssetServiceItemButton.Name, row)
            End If
        End Sub

#End Region

#Region " Filter Event Handlers "

        ''' <summary>
        ''' Clearing the cached grid data makes GetState report HasInvalidGrid and forces the next
        ''' grid refresh to reload, so the new filter values are used.
        ''' </summary>
        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
            Dim fields = _cfg.Fields
            'Reset Grid Items
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Restores the filter defaults: spawn parameters are replaced, the location name filter is
        ''' emptied, and both the recent and current user checkboxes are checked before the screen
        ''' refreshes.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                'Reset Grid Items
                Grid_DATA.CacheItem = Nothing

                'set default values
                _cfg.SpawnParameters = New SpawnParameters
                .DeliveryPalletStockLocationNameFilterTextBox.Value = Nothing
                .IsRecentFilterCheckBox.IsChecked = True
                .IsCurrentUserFilterCheckBox.IsChecked = True

                ' Unlike the Filter button, the clear path marks the filter as not clicked before
                ' refreshing.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After collapsing the filter panel, focus moves to the first control in the content
        ''' panel; this needs that panel to contain at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expanding the panel puts focus on the first filter, the same place the editor's Cancel
        ''' path returns to.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' On every text change the Filter button's modal permission tracks
        ''' DataBinder.Filters_IsValid, so an invalid filter cannot be applied with the button or
        ''' with Alt+F.
        ''' </summary>
        Public Sub DeliveryPalletStockLocationNameFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    ' ModalPermissionType is used here, leaving the state permissions that
                    ' RefreshState resets free for its own rules.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If


                    'Reset Grid Items
                    Grid_DATA.CacheItem = Nothing

                    'set control state in filter changed
                    If _cfg.IsInitialised Then
                        ' Once the screen is initialised, a filter edit hides the content panel
                        ' and clears the clicked flag, so results from the old filter are not
                        ' shown as if they matched the new one.
                        _cfg.IsFilterButtonClicked = False

                        ' The check on IsInitialised keeps the content panel from being hidden
                        ' while the screen is still setting up its first filter values.
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'apply control state
                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence as the location text filter: validate filters, drop the grid cache, hide
        ''' content after initialisation and recalculate control state.
        ''' </summary>
        Public Sub IsRecentFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If


                    'Reset Grid Items
                    Grid_DATA.CacheItem = Nothing

                    'set control state in filter changed
                    If _cfg.IsInitialised Then
                        ' Toggling the recent checkbox makes the current results stale, so the
                        ' clicked flag is cleared until Filter is pressed again.
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'apply control state
                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence for the current user checkbox; because the cache is cleared, RefreshState
        ''' then disables every action button through HasInvalidGrid.
        ''' </summary>
        Public Sub IsCurrentUserFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If


                    'Reset Grid Items
                    Grid_DATA.CacheItem = Nothing

                    'set control state in filter changed
                    If _cfg.IsInitialised Then
                        ' The content stays hidden until Filter is pressed again with this
                        ' checkbox value.
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'apply control state
                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " Control State "

        ''' <summary>
        ''' Builds the State from six flags, and their order must match State's constructor: no
        ''' cached grid data, no SalesOrderID, pallet checked in, different pallet location,
        ''' inactive (IsActive matched against False) and order checked in.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing,
                               Not .SalesOrderID.HasValue,
                               ExactMatch(.IsDeliveryPalletCheckedIn, True),
                               ExactMatch(.IsDifferentDeliveryPalletLocation, True),
                               ExactMatch(.IsActive, False),
                               ExactMatch(.IsSalesOrderCheckedIn, True))
            End With
        End Function

        ''' <summary>
        ''' Recomputes every action button's permission from a fresh State: each button is reset,
        ''' each true condition can only set Disabled, and then all are applied. As a result, one
        ''' true condition is enough to disable a button.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' The snapshot is kept in CurrentState so other code can read the conditions
                    ' that produced the current button state.
                    _currentState = GetState()

                    'set all to enabled
                    .MainTab.ControlPermissions.ResetState()

                    .AddSalesOrderLine_CheckInButton.ControlPermissions.ResetState()
                    .StockLocation_DeliveryPalletCheckInButton.ControlPermissions.ResetState()
                    .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.ResetState()
                    .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.ResetState()
                    .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.ResetState()
                    .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.ResetState()

                    'go through individual states and set permissions
                    If _currentState.HasInvalidGrid Then
                        ' The Add button has six disabling conditions; it is the only button also
                        ' blocked by IsDeliveryPalletCheckedIn and IsNotActive. For example, a
                        ' pallet already checked in on an active, not-yet-checked-in order
                        ' disables Add but leaves the pallet and mode buttons enabled.
                        .AddSalesOrderLine_CheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoSalesOrderID Then
                        .AddSalesOrderLine_CheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsDeliveryPalletCheckedIn Then
                        .AddSalesOrderLine_CheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsDifferentDeliveryPalletLocation Then
                        .AddSalesOrderLine_CheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsNotActive Then
                        .AddSalesOrderLine_CheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsSalesOrderCheckedIn Then
                        .AddSalesOrderLine_CheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The pallet check-in button and the four mode buttons share the same four
                    ' conditions: invalid grid, no sales order, different pallet location and
                    ' order already checked in.
                    If _currentState.HasInvalidGrid Then
                        .StockLocation_DeliveryPalletCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoSalesOrderID Then
                        .StockLocation_DeliveryPalletCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsDifferentDeliveryPalletLocation Then
                        .StockLocation_DeliveryPalletCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsSalesOrderCheckedIn Then
                        .StockLocation_DeliveryPalletCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasInvalidGrid Then
                        .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoSalesOrderID Then
                        .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsDifferentDeliveryPalletLocation Then
                        .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsSalesOrderCheckedIn Then
                        .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasInvalidGrid Then
                        .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoSalesOrderID Then
                        .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsDifferentDeliveryPalletLocation Then
                        .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsSalesOrderCheckedIn Then
                        .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasInvalidGrid Then
                        .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoSalesOrderID Then
                        .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsDifferentDeliveryPalletLocation Then
                        .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsSalesOrderCheckedIn Then
                        .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasInvalidGrid Then
                        .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoSalesOrderID Then
                        .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsDifferentDeliveryPalletLocation Then
                        .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.IsSalesOrderCheckedIn Then
                        .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    'apply permissions and send events
                    .AddSalesOrderLine_CheckInButton.ControlPermissions.ApplyPermissionType()
                    ' MainTab is applied last, after all the buttons, having been reset at the
                    ' start together with them.
                    .StockLocation_DeliveryPalletCheckInButton.ControlPermissions.ApplyPermissionType()
                    .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.ApplyPermissionType()
                    .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.ApplyPermissionType()
                    .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.ApplyPermissionType()
                    .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#End Region

#Region " Text Changed Event Handlers "

        ''' <summary>
        ''' Keeps ConsignmentClientName in step with SalesOrderID: when an ID is present the name is
        ''' read from the sales order record, and when it is empty the name is cleared so a previous
        ''' order's client is not left showing.
        ''' </summary>
        Public Sub SalesOrderID_TextChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If .SalesOrderID.HasValue Then
                        ' A failed lookup goes to the catch blocks and closes the screen through
                        ' the abort path, not through the custom method log.
                        .ConsignmentClientName = DataLayer.SalesOrder.Get(.SalesOrderID, Nothing).GetSingleValue(Of String)(Silos.SalesOrder.Fields.CONSIGNMENTCLIENTNAME, True)
                    Else
                        .ConsignmentClientName = Nothing
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

    End Class
End Namespace
