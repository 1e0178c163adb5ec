' Drives a screen that lists sales order lines for dispatch approval, turning filter changes, grid
' edits, shortcut keys and button clicks into control permissions, data refreshes and saves.
' Filter handlers cascade dependent drop-downs through the APSV.DataLayer simple lists, discard
' the cached grid rows, hide results once the screen is initialised, and call RefreshState.
' RefreshState builds a State through GetState and lowers control permissions from its flags. Grid
' edits flow through the GridChanged handler into
' SalesOrderLine_DispatchApproval_RefreshControlPermissions, which locks the rest of the
' application while changes are pending and enables Save only when the data is dirty and valid.
' Saving runs PreSave, the data binder's grid save, an optional PostSave and then a refresh, and
' most handlers route exceptions into _cfg.SetAbortAndClose followed by a critical-error check.
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.Structures
Imports System.Diagnostics.CodeAnalysis
Namespace SalesOrderLine_DispatchApproval.Details
''' <summary>
''' Keeps no screen data of its own beyond the Configuration and the last computed State. Controls
''' are reached through _cfg.Fields and data loading through _cfg.DataBinder. Cached rows live in
''' the shared SalesOrderLine_DispatchApprovalGrid_DATA and FILTER_PANEL_DATA members, so several
''' handlers here communicate by clearing or filling those caches rather than by passing values to
''' each other.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Set once by the constructor and never reassigned, because it is ReadOnly. Every handler
    ''' depends on it for fields, data binder, custom methods, refresh and the abort-and-close flag.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState. Until RefreshState first runs it holds the default value for
    ''' State.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Lets other classes in the assembly read the State that RefreshState last stored.
    ''' RefreshState_SalesOrderLine_DispatchApprovalGrid does not read it and builds a fresh State
    ''' of its own.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Only stores the configuration. No control is touched here, so the fields do not need to
    ''' exist yet when this object is created.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the dispatch order details screen for Fields.DispatchOrderID. RefreshState gives this
    ''' button a state permission of None when the state's Add flag is set. The permission refresh
    ''' gives it None while the screen holds unsaved changes. This handler has no Try block, so an
    ''' exception from OpenScreen propagates to the caller.
    ''' </summary>
    Public Sub EDITDISPATCHORDERBUTTON_Click(sender As Object, e As System.EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        Dim screenParameters As New Screens.DispatchOrder.Details.SpawnParameters()
        screenParameters.DispatchOrderID = screenFields.DispatchOrderID

        App.MainForm.OpenScreen(GetType(Screens.DispatchOrder.Details.Configuration), screenParameters, False)
    End Sub

    ''' <summary>
    ''' Opens the undo-dispatch-approval screen for the current dispatch order, passing the
    ''' consignment client filter's value along with it. That value is Nothing when no client is
    ''' chosen. RefreshState removes this button when either the Add flag or the
    ''' ZeroDispatchApprovedAssetCount flag is set.
    ''' </summary>
    Public Sub EDITSALESORDERLINE_UNDODISPATCHAPPROVALBUTTON_Click(sender As Object, e As System.EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        Dim screenParameters As New Screens.SalesOrderLine_UndoDispatchApproval.Details.SpawnParameters()
        screenParameters.ConsignmentClientID = screenFields.ConsignmentClientIDFilterComboBox.SelectedValue
        screenParameters.DispatchOrderID = screenFields.DispatchOrderID

        App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_UndoDispatchApproval.Details.Configuration), screenParameters, False)
    End Sub

    Public Sub SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton_Click(sender As Object, e As System.EventArgs)
        Dim screenFields As Fields = _cfg.Fields
        ' The entire approve-all action is delegated to the custom methods object, and its result
        ' is kept on _cfg.CustomMethodResult. This handler triggers no refresh afterwards, so any
        ' data change made by the custom code appears only when something else refreshes the
        ' screen.
        Try

            ' call dev's custom code
            _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton_Click(sender, e)

            ' display message
            If _cfg.CustomMethodResult.HasMessage Then
                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

        Catch ex As Exception
            ' Exceptions here go to LogCustomMethodException rather than SetAbortAndClose. A
            ' failure in the custom code is therefore logged without setting the abort flag or
            ' closing the screen, unlike the other handlers in this class.
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Maps shortcut keys to screen actions. F12 and F11 only move focus to Save and Cancel. Alt+S,
    ''' Alt+C, Alt+F and Alt+L also invoke the matching click handler, but only when that button
    ''' currently holds Write permission. The Save and Cancel shortcuts work only while the dispatch
    ''' approval tab is selected. In each Alt test, = binds tighter than And, so e.Alt And e.KeyCode
    ''' = Keys.S is evaluated as e.Alt And (e.KeyCode = Keys.S).
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = .Fields.SalesOrderLine_DispatchApprovalTab.Name Then
                        .Fields.SalesOrderLine_DispatchApprovalSaveButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = .Fields.SalesOrderLine_DispatchApprovalTab.Name Then
                        .Fields.SalesOrderLine_DispatchApprovalSaveButton.Select()
                        ' Passing Nothing for sender and e is enough because the save handler
                        ' reads neither. The save handler still repeats its own Write-permission
                        ' check and runs PreSave before saving.
                        .BusinessLogic.SalesOrderLine_DispatchApprovalSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = .Fields.SalesOrderLine_DispatchApprovalTab.Name Then
                        .Fields.SalesOrderLine_DispatchApprovalCancelButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.SalesOrderLine_DispatchApprovalCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = .Fields.SalesOrderLine_DispatchApprovalTab.Name Then
                        .Fields.SalesOrderLine_DispatchApprovalCancelButton.Select()
                        ' CancelButton_Click also ignores its arguments. It either closes the
                        ' screen or reloads it, depending on whether a dispatch order is loaded.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    ' Filter Fields
                ElseIf e.KeyCode = Keys.F4 Then
                    ' A zero-width column for the expanded filter panel is taken as collapsed.
                    ' Example: with width 0, F4 highlights the expand button; with any other
                    ' width, it highlights the collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' Alt+F behaves like pressing Filter: it discards the cached grid rows,
                        ' marks the filter as applied and refreshes the whole configuration.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.FilterPanelClearButton.Select()
                        ' Alt+L clears every filter control and the spawn parameters before
                        ' refreshing.
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If

                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own message, parameter text and user message, and
            ' these are forwarded. Any other exception passes Nothing for those three. In both
            ' cases the handler name is the final argument.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "KeyDown")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "KeyDown")

        Finally
            ' This check runs in Finally whether or not this call threw. An abort flag already set
            ' by earlier code on the same configuration will also send the screen to
            ' ScreenCriticalError here.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the dispatch approval grid when its tab is refreshed. It initialises the grid the
    ''' first time, reapplies the state-based permissions on the IsSelected column, and then rebinds
    ''' the data if any of three conditions holds.
    ''' </summary>
    Public Sub RefreshGrids_SalesOrderLine_DispatchApprovalTab(sender As System.Object, e As System.EventArgs)

        If Not _cfg.Fields.SalesOrderLine_DispatchApprovalGrid.IsInitialised Then
            ' Initialise runs once per grid; IsInitialised guards later calls so columns are not
            ' set up twice.
            _cfg.Fields.SalesOrderLine_DispatchApprovalGrid.Initialise()
        End If

        _cfg.BusinessLogic.RefreshState_SalesOrderLine_DispatchApprovalGrid()

        ' Rebinding happens when the configuration is not yet initialised, when the grid holds
        ' edits, or when the cached grid data reports itself invalid. Filter handlers set that
        ' cache's CacheItem to Nothing. When none of the three holds, the existing rows stay as
        ' they are.
        If Not _cfg.IsInitialised OrElse (_cfg.Fields.SalesOrderLine_DispatchApprovalGrid.IsDirty) OrElse Not SalesOrderLine_DispatchApprovalGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_SalesOrderLine_DispatchApprovalGrid()
            ' After a rebind, the grid's dependency permission is raised to Write. Without a
            ' rebind, the grid keeps whatever dependency permission it had before.
            _cfg.Fields.SalesOrderLine_DispatchApprovalGrid.ControlPermissions.DependencyPermissionType = PermissionType.Write
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh State through GetState instead of reading _currentState. The decision
    ''' therefore follows the field values as they are right now, even if RefreshState has not run
    ''' since they last changed.
    ''' </summary>
    Public Sub RefreshState_SalesOrderLine_DispatchApprovalGrid()

        Try
            With _cfg.Fields
                Dim gridState = Me.GetState()

                ' Both the grid and the IsSelected column are reset before any rule is applied.
                ' This means a Read set during an earlier single-and-dispatched state is lifted
                ' once the state no longer reports it.
                .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.ResetState()

                Fields.SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected.ControlPermissions.ResetState()

                ' When the state reports IsSingleAndDispatched, the grid and its IsSelected column
                ' both become read-only, so rows cannot be ticked for approval.
                If gridState.IsSingleAndDispatched Then
                    .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                If gridState.IsSingleAndDispatched Then
                    ' Only the IsSelected column's permission is applied here. The grid's own
                    ' permission takes effect when
                    ' SalesOrderLine_DispatchApproval_RefreshControlPermissions calls
                    ' ApplyPermissionType on the grid.
                    Fields.SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                ' apply the permission levels
                Fields.SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "RefreshState_SalesOrderLine_DispatchApprovalGrid")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "RefreshState_SalesOrderLine_DispatchApprovalGrid")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs for each grid change. It stamps the changed row's COLUMN_ISVALID cell, which
    ''' SalesOrderLine_DispatchApprovalGrid_IsValid later scans across all rows, and then recomputes
    ''' screen-wide permissions tagged as a GridChange. When the row is Nothing, the stamp is
    ''' skipped but the permission refresh still runs.
    ''' </summary>
    Public Sub SalesOrderLine_DispatchApprovalGrid_GridChanged(sender As Object, row As GridRow)

        'Set IsValid column
        If row IsNot Nothing Then
            ' SalesOrderLine_DispatchApprovalGrid_RowIsValid returns True for any row that is not
            ' Nothing. Because this line is reached only for such rows, it writes True each time
            ' it runs.
            row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ISVALID) = SalesOrderLine_DispatchApprovalGrid_RowIsValid(row)
        End If

        ' enable/disable fields based upon the value of the grid
        SalesOrderLine_DispatchApproval_RefreshControlPermissions(UserInteractionType.GridChange, _cfg.Fields.SalesOrderLine_DispatchApprovalGrid.Name)

    End Sub

    ''' <summary>
    ''' Keeps the IsSelected tick in step with edits. GridChanged runs first, before the tick is
    ''' adjusted, so the permission refresh it triggers sees the row as it was before the writes
    ''' below.
    ''' </summary>
    Public Sub SalesOrderLine_DispatchApprovalGrid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            Me.SalesOrderLine_DispatchApprovalGrid_GridChanged(sender, row)

            If Not column Is Fields.SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected Then
                ' Editing any cell other than IsSelected ticks the row. Example: changing a value
                ' on an unticked row sets IsSelected to True, so that row counts in the
                ' selected-row test further down.
                row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected) = True


            Else
                ' Unticking IsSelected clears COLUMN_HASCHANGED for that row. Ticking it leaves
                ' COLUMN_HASCHANGED unchanged.
                If row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected) = False Then
                    row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_HASCHANGED) = False

                End If
            End If

            ' GeneralHelpers.Filter keeps rows whose IsSelected column equals True. If none
            ' remain, for example after the user unticks the last selected row, the grid's dirty
            ' flag is cleared and permissions are recomputed. The permission refresh then no
            ' longer counts the grid as dirty, although the data binder's own dirty flag still
            ' counts.
            If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(.SalesOrderLine_DispatchApprovalGrid.Data, Fields.SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected.ColumnName, True)) Then
                .SalesOrderLine_DispatchApprovalGrid.IsDirty = False
                _cfg.BusinessLogic.SalesOrderLine_DispatchApproval_RefreshControlPermissions(UserInteractionType.GridChange, .SalesOrderLine_DispatchApprovalGrid.Name)
            End If

        End With

    End Sub


    ''' <summary>
    ''' Routes grid button clicks by name. Both the incoming name and each case label pass through
    ''' UCase, so the match ignores letter case. A name that matches no case does nothing.
    ''' </summary>
    Public Sub SalesOrderLine_DispatchApprovalGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case UCase(buttonName)

                Case UCase("SALESORDERLINE_DISPATCHAPPROVALGRID_EDITASSETBUTTON")

                    ' The Edit Asset branch opens only when the row has a SalesOrderLineID. The ID
                    ' handed to the asset screen is taken from the row's AssetID column.
                    If row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderLineID) IsNot Nothing Then
                        Dim screenParameters = New Screens.Asset.Details.SpawnParameters()
                        screenParameters.AssetID = row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.AssetID)
                        App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), screenParameters, False)
                    End If

                Case UCase("SALESORDERLINE_DISPATCHAPPROVALGRID_EDITSALESORDERBUTTON")

                    ' The Edit Sales Order branch uses the same SalesOrderLineID guard. It passes
                    ' the row's SalesOrderID to the sales order details screen.
                    If row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderLineID) IsNot Nothing Then
                        Dim screenParameters = New Screens.SalesOrder.Details.SpawnParameters()
                        screenParameters.SalesOrderID = row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderID)
                        App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), screenParameters, False)
                    End If

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Acts only when the clicked column is the error button column and the row's COLUMN_ERRORFLAG
    ''' is set. Clicks on other columns, or on rows without the flag, are ignored.
    ''' </summary>
    Friend Sub SalesOrderLine_DispatchApprovalGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        With _cfg.Fields
            If column.Equals(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORFLAG) Then
                ' A flagged row with blank error text still produces a dialog, using the fixed
                ' fallback message below instead of its own text.
                If row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORTEXT), False)
                Else
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Double-clicking a row acts like the grid's Edit Asset button. It is gated by the first item
    ''' of the grid's drop-down button menu: Write permission allows it, and Read allows it only
    ''' when that item is neither a data action nor modal. Any other permission makes the
    ''' double-click do nothing.
    ''' </summary>
    Friend Sub SalesOrderLine_DispatchApprovalGrid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            If Fields.SalesOrderLine_DispatchApprovalGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Write _
                    OrElse (Fields.SalesOrderLine_DispatchApprovalGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Read _
                            AndAlso Not Fields.SalesOrderLine_DispatchApprovalGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction _
                            AndAlso Not Fields.SalesOrderLine_DispatchApprovalGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) _
                Then
                Me.SalesOrderLine_DispatchApprovalGrid_ButtonClick(sender, "SALESORDERLINE_DISPATCHAPPROVALGRID_EDITASSETBUTTON", row)
            End If
        End With
    End Sub

#Region "FilterPanel"

    ''' <summary>
    ''' Applies the current filters. It discards the cached grid rows so they are not reused, and
    ''' records in IsFilterButtonClicked that results were requested before _cfg.Refresh() rebuilds
    ''' the screen. Each filter handler below sets that flag back to False and hides the content
    ''' panel once the screen is initialised, so a changed filter hides results until Filter is
    ''' pressed again.
    ''' </summary>
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Resets each filter control to empty and unchecks both storage check boxes. It also replaces
    ''' SpawnParameters with a new instance, so values the screen was opened with no longer apply on
    ''' the next Refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

            _cfg.SpawnParameters = New SpawnParameters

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
            ' SalesOrderID and the selector text are cleared together because the selector button
            ' stores both: the ID as the value and the full name as the displayed text.
            .SalesOrderID = Nothing
            .SalesOrderIDFilterSelector.Value = Nothing
            .FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
            .FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
            .ReturnReasonIDFilterComboBox.SelectedValue = Nothing
            .ManufacturerIDFilterComboBox.SelectedValue = Nothing
            .FailureCategoryIDFilterComboBox.SelectedValue = Nothing
            .RepatAssetDecisionIDFilterComboBox.SelectedValue = Nothing
            .AssetSerialNoFilterTextBox.Value = Nothing
            .IsInStorageFilterCheckBox.IsChecked = False
            .IsNotInStorageFilterCheckBox.IsChecked = False
            ' Unlike FilterButton_Click, which sets this flag to True before the same Refresh
            ' call, clearing the filters leaves it False.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With
    End Sub

    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
        ' Collapses the filter panel and moves focus to the first child of the content panel. The
        ' cast and Controls(0) require that the panel found by CONTENT_PANEL is a TableLayoutPanel
        ' with at least one control.
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
        ' Expands the filter panel and puts focus on the first filter, which is the mirror of the
        ' collapse handler above.
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub


    Public Sub SalesOrderIDFilterSelector_Button_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' The sales order selector dialog is narrowed to the chosen consignment client.
            ' RefreshState and the consignment client handler make this button usable only while a
            ' client is selected.
            Dim screenParameters As New Screens.SalesOrder.Selector.SpawnParameters
            screenParameters.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue
            screenParameters.SalesOrderID = Nothing
            Dim screenResult As ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), screenParameters)
            ' Any result other than Cancel copies the chosen order's SalesOrderID into
            ' Fields.SalesOrderID and its SalesOrderFullName into the selector text. Cancel leaves
            ' both unchanged.
            If Not screenResult.Result = DialogResult.Cancel Then
                .SalesOrderID = CType(screenResult.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderID
                .SalesOrderIDFilterSelector.Value = CType(screenResult.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderFullName
            End If

        End With
    End Sub

    ''' <summary>
    ''' A consignment client change cascades through the filters. It clears the service contract and
    ''' model group selections, reloads the service contract list when an asset type is also chosen,
    ''' and reloads the model group list when both asset type and workflow type are chosen. It also
    ''' drops the chosen sales order and enables the sales order selector button only while a client
    ''' is present.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state (Hidden greys a button that is not a data action)
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' When the client is cleared, the model group selection is cleared here. The model
                ' group selection is also reset further down for any client value.
                If .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                End If

                .ServiceContractIDFilterComboBox.SelectedValue = Nothing

                ' If AssetType and ConsignmentClient, populate ServiceContract
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                    ' Example: with both an asset type and a client chosen, the contract list is
                    ' fetched filtered by those two values, with the remaining arguments Nothing
                    ' or False. If either is missing, the Else branch empties the combo and makes
                    ' it read-only through its dependency permission.
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)

                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                        ' A failed load throws a ScreenDataException built from the cache item.
                        ' The Catch below turns it into an abort-and-close, and the rest of the
                        ' cascade does not run.
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
                    End If

                    ' WFSV.IsSuppressEvents is set True only around the Initialize call and set
                    ' back to False immediately afterwards.
                    WFSV.IsSuppressEvents = True
                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    WFSV.IsSuppressEvents = False
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ServiceContractIDFilterComboBox.Clear()
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                .ModelGroupIDFilterComboBox.SelectedValue = Nothing

                ' If AssetType and WorkflowType ' populate ModelGroup
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The model group list takes every filter it depends on: asset model, asset
                    ' type, consignment client, owner client, service contract and workflow type.
                    ' This is why each of those handlers reloads the list with the current values.
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                    WFSV.IsSuppressEvents = False
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ModelGroupIDFilterComboBox.Clear()
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                ' The chosen sales order is dropped because the selector dialog that produced it
                ' was narrowed to the previous client.
                .SalesOrderID = Nothing

                .SalesOrderIDFilterSelector.Value = Nothing

                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                    ' With a client chosen, the selector button's dependency permission is Write;
                    ' without one it is None. This matches the client value that
                    ' SalesOrderIDFilterSelector_Button_Click passes to the dialog.
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.None
                End If

                ' With CacheItem set to Nothing, GetState's grid-data argument becomes True, and
                ' the cached rows cannot be reused until the filter is applied again.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                ' While the configuration is not yet initialised, the content panel and the
                ' filter-clicked flag are left alone. After initialisation, any filter change
                ' hides results until Filter is pressed.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' An owner client change affects only the model group list, which takes the owner client as
    ''' one of its inputs. The service contract list does not depend on the owner, so it is left
    ''' untouched.
    ''' </summary>
    Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' A cleared owner clears the model group selection. The model group selection is
                ' then reset again whatever the owner value is.
                If .OwnerClientIDFilterComboBox.SelectedValue Is Nothing Then
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                End If

                .ModelGroupIDFilterComboBox.SelectedValue = Nothing

                ' If AssetType and WorkflowType ' populate ModelGroup
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Model groups reload only when both asset type and workflow type are chosen.
                    ' The owner value passed here is the newly selected one, or Nothing when it
                    ' was cleared.
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                    WFSV.IsSuppressEvents = False
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ModelGroupIDFilterComboBox.Clear()
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                ' Dropping the cached grid rows forces results to be reloaded under the new owner
                ' rather than reused.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "OwnerClientIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "OwnerClientIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Asset type is the root of the filter cascade. It rebuilds the asset model list, then the
    ''' service contract list, and then the model group list. The model group reload comes after the
    ''' asset model and service contract have been reset and reloaded, so it receives their current
    ''' values rather than those from before the change.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' The previous model selection is reset before the list is rebuilt, because a
                ' model chosen under the old asset type may not exist under the new one.
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                ' If AssetType, populate AssetModel
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Example: choosing an asset type loads its models through
                    ' AssetModel_SimpleList.Get(Nothing, assetType, False) and makes the model
                    ' combo writable. Clearing the asset type empties the model combo and makes it
                    ' read-only.
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    WFSV.IsSuppressEvents = False
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .AssetModelIDFilterComboBox.Clear()
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                .ServiceContractIDFilterComboBox.SelectedValue = Nothing

                ' If AssetType and ConsignmentClient, populate ServiceContract
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                    ' Service contracts need both an asset type and a consignment client, the same
                    ' rule the consignment client handler applies. Either handler can therefore
                    ' rebuild the list, depending on which filter was chosen last.
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    WFSV.IsSuppressEvents = False
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ServiceContractIDFilterComboBox.Clear()
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If


                .ModelGroupIDFilterComboBox.SelectedValue = Nothing

                ' If AssetType and WorkflowType ' populate ModelGroup
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The model group reload uses the same six inputs as in the other handlers.
                    ' Here the asset model and service contract values are the ones just reset
                    ' above.
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                    WFSV.IsSuppressEvents = False
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ModelGroupIDFilterComboBox.Clear()
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                ' Cached grid rows are discarded after the whole cascade, so a later load sees the
                ' final filter set rather than an intermediate one.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' A model change reloads only the model group list, because asset model is one of its inputs.
    ''' Asset type and workflow type remain the two required inputs for that reload.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                .ModelGroupIDFilterComboBox.SelectedValue = Nothing

                ' If AssetType and WorkflowType ' populate ModelGroup
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Model groups are rebuilt with the newly chosen model, which may be Nothing
                    ' when the model filter was cleared.
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                    WFSV.IsSuppressEvents = False
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ModelGroupIDFilterComboBox.Clear()
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                ' The remaining steps match the other filter handlers: drop cached rows, hide
                ' results once initialised, and recompute state.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' A workflow type change reloads the model group list. The model group selection is cleared
    ''' whatever the new workflow value is, and the selected workflow row also feeds three of
    ''' GetState's arguments.
    ''' </summary>
    Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If


                If .WorkflowTypeIDFilterComboBox.SelectedValue Is Nothing Then
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                End If

                If .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                End If

                ' If AssetType and WorkflowType ' populate ModelGroup
                .ModelGroupIDFilterComboBox.SelectedValue = Nothing

                ' Workflow type is one of the two required inputs for the model group list.
                ' Clearing it leaves the model group combo empty and read-only until a workflow
                ' type is chosen again.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                    WFSV.IsSuppressEvents = False
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ModelGroupIDFilterComboBox.Clear()
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                ' Cached grid rows are dropped so results are not shown for the previous workflow
                ' type.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "WorkflowTypeIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "WorkflowTypeIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' A service contract change reloads model groups using the newly chosen contract. Because
    ''' GetState checks whether a contract is chosen, the RefreshState at the end can switch the
    ''' model group combo between read-only and writable.
    ''' </summary>
    Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Clearing the contract clears the model group selection. The model group
                ' selection is then reset again whatever the contract value is.
                If .ServiceContractIDFilterComboBox.SelectedValue Is Nothing Then
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                End If

                .ModelGroupIDFilterComboBox.SelectedValue = Nothing

                ' If AssetType and WorkflowType ' populate ModelGroup
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Model groups are reloaded only when both asset type and workflow type are
                    ' chosen, and the reload passes in the current contract.
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                    WFSV.IsSuppressEvents = False
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
                Else
                    .ModelGroupIDFilterComboBox.Clear()
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                ' Dropping the cached grid rows keeps GetState's grid-data argument in step with
                ' the changed filter.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub


    ''' <summary>
    ''' Model group is a leaf filter with no dependants. A change only re-evaluates the filter
    ''' button, drops cached rows, hides results once initialised, and recomputes state.
    ''' </summary>
    Public Sub ModelGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If


                ' Cached rows are dropped so the grid data reported by GetState matches the new
                ' model group selection.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ModelGroupIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ModelGroupIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Whatever the new location is, both stock location name text boxes are cleared. The selected
    ''' value is then copied to FilterAutoPopulateHelper.LocationID, which is state held outside
    ''' this class. When the refreshed State reports HasNoLocationIDFilter, RefreshState makes both
    ''' name boxes read-only.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' When Null zero out HandlingUnitStockLocation & HandlingUnitStockLocation name
                If .LocationIDFilterComboBox.SelectedValue Is Nothing Then
                    ' The name text boxes are cleared whether the location is set or cleared, so a
                    ' name typed under the previous location is not carried over.
                    .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                End If

                ' When not null zero out HandlingUnitStockLocationName
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                End If

                ' When null zero out StockLocationName
                If .LocationIDFilterComboBox.SelectedValue Is Nothing Then
                    .StockLocationNameFilterTextBox.Value = Nothing
                End If

                ' When not null zero out StockLocationName
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .StockLocationNameFilterTextBox.Value = Nothing
                End If

                ' FilterAutoPopulateHelper.LocationID receives Nothing when the location filter is
                ' cleared.
                FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

                ' Cached grid rows are dropped so results reload under the new location.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The handling unit stock location name is a leaf text filter. Each text change re-evaluates
    ''' the filter button, discards cached rows, hides results once initialised, and recomputes
    ''' state.
    ''' </summary>
    Public Sub HandlingUnitStockLocationNameFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If


                ' Because this runs on every text change, typing a multi-character name repeats
                ' these steps for each change.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "HandlingUnitStockLocationNameFilterTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "HandlingUnitStockLocationNameFilterTextBox_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The stock location name follows the same leaf pattern as the handling unit name.
    ''' RefreshState keeps it read-only while no location is chosen.
    ''' </summary>
    Public Sub StockLocationNameFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If


                ' Cached rows are dropped so a search cannot show rows matched by the previous
                ' name.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "StockLocationNameFilterTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "StockLocationNameFilterTextBox_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs when the sales order selector's text changes, including when the selector button writes
    ''' a chosen order's full name. This handler does not modify Fields.SalesOrderID.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If


                ' Cached grid rows are dropped so a different sales order does not reuse rows
                ' loaded for the previous one.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The asset match type is a leaf filter. It has no dependent drop-downs, and it affects only
    ''' the filter button, the cached rows, whether results are shown, and the state.
    ''' </summary>
    Public Sub FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Cached rows are dropped so results reload with the new match type once Filter is
                ' pressed.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The asset status filter follows the leaf pattern and does not cascade to any other filter.
    ''' </summary>
    Public Sub FilterAssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Cached rows are dropped so the grid is reloaded for the new status instead of
                ' reused.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "FilterAssetStatusIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "FilterAssetStatusIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The return reason filter follows the same leaf pattern, and its validity feeds the filter
    ''' button through Filters_IsValid.
    ''' </summary>
    Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Clearing the cached rows also makes GetState report no grid data until results
                ' are loaded again.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ReturnReasonIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ReturnReasonIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The manufacturer filter is a leaf filter with no dependants; it only affects the filter
    ''' button, the cached rows, result visibility and the state.
    ''' </summary>
    Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Cached rows are dropped so no stale manufacturer results remain available.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The failure category filter is a leaf filter handled exactly like the other leaf filters.
    ''' </summary>
    Public Sub FailureCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Cached rows are dropped, and results stay hidden until the filter is applied
                ' again.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "FailureCategoryIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "FailureCategoryIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The repat asset decision filter is a leaf filter. Its only effects are on the filter button,
    ''' the cached rows, result visibility and the state.
    ''' </summary>
    Public Sub RepatAssetDecisionIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Cached rows are dropped so a later load uses the new decision value.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "RepatAssetDecisionIDFilterComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "RepatAssetDecisionIDFilterComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The asset serial number is a free-text leaf filter. Each text change re-checks filter
    ''' validity and hides results until Filter is pressed.
    ''' </summary>
    Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If


                ' Cached rows are dropped on each text change, so a partial serial number never
                ' leaves old results in use.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' The two storage check boxes are mutually exclusive. Ticking this one unticks the "not in
    ''' storage" box, while unticking it changes nothing else, so both can be left clear.
    ''' </summary>
    Public Sub IsInStorageFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Example: with "not in storage" ticked, ticking "in storage" sets the other box
                ' to False.
                If .IsInStorageFilterCheckBox.IsChecked Then
                    .IsNotInStorageFilterCheckBox.IsChecked = False
                End If

                ' Cached rows are dropped so results reload with the new storage condition.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "IsInStorageFilterCheckBox_ToggleStateChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "IsInStorageFilterCheckBox_ToggleStateChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub


    ''' <summary>
    ''' This mirrors the "in storage" handler: ticking "not in storage" unticks the other box, so at
    ''' most one of the two stays checked.
    ''' </summary>
    Public Sub IsNotInStorageFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' Set the Filter Button modal state
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Only a ticked state clears the opposite box; unticking this one leaves the other
                ' as it was.
                If .IsNotInStorageFilterCheckBox.IsChecked Then
                    .IsInStorageFilterCheckBox.IsChecked = False
                End If

                ' Cached rows are dropped, and results stay hidden until Filter is pressed.
                SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' state may have change, refresh
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "IsNotInStorageFilterCheckBox_ToggleStateChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "IsNotInStorageFilterCheckBox_ToggleStateChanged")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Recomputes permissions that depend on unsaved changes. The whole modal block runs only when
    ''' the screen's dirty state differs from the last value this method saw. After that block, the
    ''' Save and Cancel buttons are evaluated on every call, and the grid's permissions are applied
    ''' at the end. Callers tag the call with a UserInteractionType, which decides whether the grid
    ''' itself is touched.
    ''' </summary>
    Public Sub SalesOrderLine_DispatchApproval_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' A Static local in an instance method keeps one value per BusinessLogic instance across
        ' calls, starting at False. Example: the first call on a clean screen sees False and
        ' False, so the modal block is skipped; a later call with pending edits sees True and
        ' False, so the block runs and stores True.
        Static my_IsDirty_FieldsGroup_SalesOrderLine_DispatchApproval As Boolean

        Dim leftWindowsPermissionType As PermissionType
        Dim topWindowsPermissionType As PermissionType

        With _cfg.Fields
            ' Retain the current dirty states so that we can check for changes.
            Dim dataBinderIsDirty As Boolean = _cfg.DataBinder.IsDirty

            ' Grid edits count as dirty even when the data binder itself reports clean, so either
            ' source of change triggers the modal lock.
            If _cfg.Fields.SalesOrderLine_DispatchApprovalGrid.IsDirty Then
                dataBinderIsDirty = True
            End If

            ' Retain the current validity states of the FieldsGroups and Grids so that we can check for changes.
            Dim isValid As Boolean = True

            ' isValid only gates the Save button further down; it has no effect on the modal lock
            ' or on the other buttons.
            If Not Me.SalesOrderLine_DispatchApprovalGrid_IsValid() Then
                isValid = False
            End If

            If dataBinderIsDirty <> my_IsDirty_FieldsGroup_SalesOrderLine_DispatchApproval Then

                'main screen and child notifiers to save at once

                my_IsDirty_FieldsGroup_SalesOrderLine_DispatchApproval = dataBinderIsDirty

                ' Modal calculations
                App.MainForm.IsModal = dataBinderIsDirty

                ' While dirty, the left-side value is Read and the top-side value is None. When
                ' clean, both are Write. The assignments below pick one or the other for each
                ' control.
                If dataBinderIsDirty Then
                    leftWindowsPermissionType = PermissionType.Read
                    topWindowsPermissionType = PermissionType.None
                Else
                    leftWindowsPermissionType = PermissionType.Write
                    topWindowsPermissionType = PermissionType.Write
                End If

                ' Side windows are switched as well as the main menus, so navigating away is
                ' restricted while changes are pending.
                App.MainForm.SetNonActiveWindows(leftWindowsPermissionType)

                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                ' The top menu receives the left-side value, which is Read while dirty, not
                ' topWindowsPermissionType.
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = leftWindowsPermissionType

                .ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .OwnerClientIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .WorkflowTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .ServiceContractIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .ModelGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType

                .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .StockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .SalesOrderIDFilterSelector.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                ' The sales order selector button uses the top-side value, so it goes to None
                ' while dirty, whereas its text box only drops to Read.
                .SalesOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = topWindowsPermissionType
                .FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .FilterAssetStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .ReturnReasonIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .FailureCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .RepatAssetDecisionIDFilterComboBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .AssetSerialNoFilterTextBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .IsInStorageFilterCheckBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                .IsNotInStorageFilterCheckBox.ControlPermissions.ModalPermissionType = leftWindowsPermissionType


                ' The filter, clear and edit buttons all use the top-side value and therefore go
                ' to None while changes are pending.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = topWindowsPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = topWindowsPermissionType
                .EditDispatchOrderButton.ControlPermissions.ModalPermissionType = topWindowsPermissionType
                .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ModalPermissionType = topWindowsPermissionType

                ' message box helps us from knowing whether the permission change was triggered by the grid change or validator
                ' if gridchange is triggered by message box dont call grid refresh
                If userInteractionType <> RalnoRo.WinForms.Constants.UserInteractionType.GridChange Then
                    If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.MessageBox Then
                        ' The grid's modal permission changes only for MessageBox and Cancel
                        ' interactions. A GridChange or any other interaction leaves it as it was,
                        ' so editing a cell does not make the grid read-only while the user is
                        ' typing.
                        .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                    ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Cancel Then

                        .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.ModalPermissionType = leftWindowsPermissionType
                    End If

                End If


                ' Approve All also uses the top-side value and goes to None while changes are
                ' pending.
                .SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.ModalPermissionType = topWindowsPermissionType


                ' The grid's drop-down button column follows the left-side value, so it becomes
                ' Read while the screen is dirty.
                Fields.SalesOrderLine_DispatchApprovalGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = leftWindowsPermissionType

            End If

            ' Save is writable only when there is something to save and the grid is valid. For
            ' example, a dirty grid with no current row fails validation and keeps Save disabled.
            If dataBinderIsDirty AndAlso isValid Then
                ' Example: a dirty grid where one row's COLUMN_ISVALID is False gives isValid
                ' False, so Save stays Disabled even though there are changes.
                .SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                .SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


            ' Example: a screen with no DispatchOrderID shows Cancel even when clean, because
            ' CancelButton_Click then closes the screen. With a dispatch order and no changes,
            ' Cancel is hidden.
            If dataBinderIsDirty OrElse Not .DispatchOrderID.HasValue Then
                .SalesOrderLine_DispatchApprovalCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                .SalesOrderLine_DispatchApprovalCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If


            ' Applies the grid's permissions, including the modal value set above and any state
            ' value set by RefreshState_SalesOrderLine_DispatchApprovalGrid.
            .SalesOrderLine_DispatchApprovalGrid.ApplyPermissionType()

        End With

    End Sub

    Public Function SalesOrderLine_DispatchApprovalGrid_IsValid() As Boolean

        With _cfg.Fields
            ' A grid with no permission or no data counts as valid, so it does not by itself keep
            ' Save disabled.
            If .SalesOrderLine_DispatchApprovalGrid.ControlPermissions.CurrentPermissionType = PermissionType.None OrElse .SalesOrderLine_DispatchApprovalGrid.Data Is Nothing Then
                Return True

            Else
                ' Scans every row's COLUMN_ISVALID cell, which the GridChanged handler fills,
                ' looking for one that is not True.
                Dim hasInvalid As Boolean = .SalesOrderLine_DispatchApprovalGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ISVALID.ColumnName))

                If Not hasInvalid AndAlso .SalesOrderLine_DispatchApprovalGrid.IsDirty Then
                    ' Example: in a dirty grid where every row is stamped True, the result is
                    ' RowIsValid of the current row. In a clean grid with the same rows, the
                    ' method returns True without looking at the current row.
                    Return Me.SalesOrderLine_DispatchApprovalGrid_RowIsValid(.SalesOrderLine_DispatchApprovalGrid.CurrentRow(True))
                Else
                    Return Not hasInvalid
                End If

            End If


        End With

    End Function

    Public Function SalesOrderLine_DispatchApprovalGrid_RowIsValid(row As GridRow) As Boolean

        With _cfg.Fields

            ' The only row rule is presence: a row that is not Nothing is valid, and Nothing is
            ' invalid. GridChanged, the grid validity check and the Leave handler all rely on
            ' this, so adding a column check here also changes COLUMN_ISVALID stamping, the Save
            ' button and which new rows are removed when focus leaves the grid.
            If row Is Nothing Then
                Return False

            Else
                Return True
            End If

        End With

    End Function

#Region "   Switch(s)"

    ''' <summary>
    ''' All your screen's switches go in here. You can use these properties in Sub RefreshState() to set other properties.
    ''' </summary>
    Protected Function GetState() As State

        ' Builds State from twelve positional arguments computed from the fields and the grid
        ' cache. The first two are opposite results of DispatchOrderID.HasValue, so exactly one is
        ' True. When CacheItem is Nothing, the cache arguments count as no data and not max rows;
        ' If(..., False) supplies that default after ?. returns Nothing. The three workflow
        ' arguments read a Boolean column from the selected workflow row and pair it with an empty
        ' owner, client or contract filter. Example: a workflow row with ISFOREIGNASSET True and
        ' no consignment client makes the tenth argument True.
        With _cfg.Fields

            ' In each workflow argument, the SelectedValue test comes first, and AndAlso stops
            ' evaluation, so SelectedDataRow is read only when a workflow type is chosen.
            Return New State(Not .DispatchOrderID.HasValue,
                             .DispatchOrderID.HasValue,
                             Not .LocationIDFilterComboBox.SelectedValue.HasValue,
                             SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem.Data),
                             If(SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem?.IsMaxRows, False),
                             GeneralHelpers.ExactMatch(.IsMixedRepatStockCage, False),
                             GeneralHelpers.ExactMatch(.IsRepatriation, True),
                             (GeneralHelpers.ExactMatch(.IsSingle, True) AndAlso GeneralHelpers.ExactMatch(.IsComplete, True)),
                             (.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing AndAlso GeneralHelpers.ExactMatch(.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISCONSIGNMENTASSET), True) AndAlso .ServiceContractIDFilterComboBox.SelectedValue Is Nothing),
                             (.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing AndAlso GeneralHelpers.ExactMatch(.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISFOREIGNASSET), True) AndAlso .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing),
                             (.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing AndAlso GeneralHelpers.ExactMatch(.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISREPATASSET), True) AndAlso .OwnerClientIDFilterComboBox.SelectedValue Is Nothing),
                             GeneralHelpers.ExactMatch(.DispatchApprovedAssetCount, 0))

        End With

    End Function

#End Region

#Region "   Generated"

    ''' <summary>
    ''' Stores a fresh State, resets the state permission of each control it governs, lowers some of
    ''' them to Read or None according to the State's flags, and then applies them. Resetting before
    ''' setting means a rule that no longer holds is undone on the next call. When several flags
    ''' target the same control, they all set the same value, so their order does not change the
    ''' outcome.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                ' get the state
                _currentState = Me.GetState()

                ' reset the permissions so any permissions dependent on the state will be reset
                .SalesOrderLine_DispatchApprovalTab.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .SalesOrderLine_DispatchApprovalTab.Name Then
                    .SalesOrderLine_DispatchApprovalTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .SalesOrderLine_DispatchApprovalTab.Name Then
                    ' The Save button's state permission is reset, set and applied only while the
                    ' dispatch approval tab is selected.
                    .SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.ResetState()
                End If

                .ConsignmentClientIDFilterComboBox.ControlPermissions.ResetState()
                .OwnerClientIDFilterComboBox.ControlPermissions.ResetState()
                .ModelGroupIDFilterComboBox.ControlPermissions.ResetState()
                .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ResetState()
                .StockLocationNameFilterTextBox.ControlPermissions.ResetState()
                .EditDispatchOrderButton.ControlPermissions.ResetState()
                .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ResetState()
                .SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.ResetState()

                ' change the permission depending on the state
                If _currentState.IsNotMixedRepatStockCage Then
                    ' Each rule below only lowers a permission after the resets above. Example: a
                    ' State with IsRepatriation True makes the owner client filter read-only until
                    ' a later call finds the flag False.
                    .ConsignmentClientIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                If _currentState.IsRepatriation Then
                    .OwnerClientIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                ' Any one of the three workflow rules makes the model group filter read-only. All
                ' three set the same value.
                If _currentState.WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract Then
                    .ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                If _currentState.WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient Then
                    .ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                If _currentState.WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient Then
                    .ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                ' With no location chosen, both stock location name boxes are read-only, which
                ' matches the location handler clearing their text.
                If _currentState.HasNoLocationIDFilter Then
                    .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                If _currentState.HasNoLocationIDFilter Then
                    .StockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If

                If _currentState.IsSingleAndDispatched Then
                    ' A single-and-dispatched state makes the tab read-only and, while the tab is
                    ' showing, the Save button too.
                    .SalesOrderLine_DispatchApprovalTab.ControlPermissions.StatePermissionType = PermissionType.Read
                    If .Tabs.SelectedTab = .SalesOrderLine_DispatchApprovalTab.Name Then
                        .SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
                    End If
                End If

                ' The Add flag removes both edit buttons, since they need a dispatch order to
                ' open.
                If _currentState.Add Then
                    .EditDispatchOrderButton.ControlPermissions.StatePermissionType = PermissionType.None
                End If
                If _currentState.Add Then
                    .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = PermissionType.None
                End If

                ' A zero dispatch-approved asset count also removes the undo button, even when a
                ' dispatch order is loaded.
                If _currentState.ZeroDispatchApprovedAssetCount Then
                    .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = PermissionType.None
                End If
                ' Approve All is removed when there is no grid data, when the cache reports
                ' IsMaxRows, or when the state is single and dispatched. Example: a load that
                ' reaches the row cap sets IsMaxRows, so Approve All goes to None.
                If _currentState.HasNoSalesOrderLine_DispatchApprovalGridData Then
                    .SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.StatePermissionType = PermissionType.None
                End If
                If _currentState.IsMaxRows Then
                    .SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.StatePermissionType = PermissionType.None
                End If
                If _currentState.IsSingleAndDispatched Then
                    .SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.StatePermissionType = PermissionType.None
                End If

                ' apply the permission levels
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                ' Applying after every rule has been set means each control's permission is
                ' recalculated once from its final values.
                .OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .EditDispatchOrderButton.ControlPermissions.ApplyPermissionType()
                .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.ApplyPermissionType()

                ' The tab's permission is applied here, and again below while the tab is selected.
                .SalesOrderLine_DispatchApprovalTab.ControlPermissions.ApplyPermissionType()

                If .Tabs.SelectedTab = .SalesOrderLine_DispatchApprovalTab.Name Then
                    .SalesOrderLine_DispatchApprovalTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .SalesOrderLine_DispatchApprovalTab.Name Then
                    .SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.ApplyPermissionType()
                End If

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "RefreshState")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchApproval\SalesOrderLine_DispatchApproval.Details\BusinessLogic.vb", "RefreshState")

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    Public Sub SalesOrderLine_DispatchApprovalSaveButton_Click(sender As Object, e As System.EventArgs)

        Dim doSave As Boolean = True
        Dim gridSaved As Boolean = True
        Dim doPostSave As Boolean = False

        With _cfg.Fields

            ' Saving proceeds only when Save holds Write permission and PreSave returns True.
            ' Because AndAlso short-circuits, PreSave is not called when the permission check
            ' fails.
            If .SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso _cfg.BusinessLogic.PreSave() Then

                If doSave Then

                    If gridSaved Then
                        ' The data binder performs the grid save. Its Boolean result chooses below
                        ' between a full refresh and a grid-only reload.
                        gridSaved = _cfg.DataBinder.SalesOrderLine_DispatchApprovalGrid_Save()
                    End If

                    If .SalesOrderLine_DispatchApprovalGrid.IsPartialSuccess Then
                        ' PostSave runs when the grid reports a partial success.
                        doPostSave = True
                    End If

                    If .SalesOrderLine_DispatchApprovalGrid.HasError Then
                        ' Example: with an ErrorCount of 2, the message reads "2 record(s) could
                        ' not be saved" followed by the fixed guidance text. Without errors, the
                        ' message is cleared so an old one is not shown again.
                        .SalesOrderLine_DispatchApprovalGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .SalesOrderLine_DispatchApprovalGrid.ErrorCount)
                    Else
                        .SalesOrderLine_DispatchApprovalGrid.SaveErrorMessage = Nothing
                    End If

                End If

                If doPostSave Then
                    _cfg.BusinessLogic.PostSave()
                End If

                If doSave And gridSaved Then
                    ' A successful save refreshes the whole configuration, which reloads the
                    ' screen's data and state.
                    _cfg.Refresh()

                Else
                    ' Refresh in case Database has since made any changes to the Records Values
                    If doSave Then
                        ' On failure only the grid is reloaded. If HasError is still True after
                        ' the reload, the message composed above is shown.
                        _cfg.DataBinder.Refresh_SalesOrderLine_DispatchApprovalGrid()
                        If .SalesOrderLine_DispatchApprovalGrid.HasError Then
                            MessageBoxHelper.ShowOK(.SalesOrderLine_DispatchApprovalGrid.SaveErrorMessage, False)
                        End If
                    End If
                End If
            End If

        End With
    End Sub


    ''' <summary>
    ''' Cancel any changes by refreshing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

        With _cfg.Fields
            ' With no dispatch order loaded, Cancel closes the screen; with one loaded, it reverts
            ' the screen by reloading.
            If Not .DispatchOrderID.HasValue Then
                ' The data binder's dirty flag is cleared before the permission refresh, so that
                ' refresh sees a clean state (unless the grid itself is still flagged dirty) and
                ' releases the modal lock before the screen closes.
                _cfg.DataBinder.IsDirty = False
                ' make sure that that form has been checked for a change of state
                SalesOrderLine_DispatchApproval_RefreshControlPermissions(UserInteractionType.Cancel, Nothing)
                RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
            Else
                ' For an existing dispatch order, the grid's counts are reset and the whole
                ' configuration is refreshed instead of closing the screen.
                .SalesOrderLine_DispatchApprovalGrid.ResetCounts()
                _cfg.Refresh()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Leaving the grid while positioned on a new row that is invalid deletes that row, so a
    ''' half-entered new row is not left behind to block Save.
    ''' </summary>
    Friend Sub SalesOrderLine_DispatchApprovalGrid_Leave(sender As Object, e As System.EventArgs)

        With _cfg.Fields

            ' CurrentRow(False) is checked for Nothing first, and AndAlso stops evaluation, so
            ' IsNewRow and the row validity check are never reached on a missing row.
            If .SalesOrderLine_DispatchApprovalGrid.CurrentRow(False) IsNot Nothing AndAlso .SalesOrderLine_DispatchApprovalGrid.CurrentRow(False).IsNewRow AndAlso Not Me.SalesOrderLine_DispatchApprovalGrid_RowIsValid(.SalesOrderLine_DispatchApprovalGrid.CurrentRow(False)) Then
                .SalesOrderLine_DispatchApprovalGrid.DeleteCurrentRow()
            End If

        End With

    End Sub

    Friend Function PostSave() As Boolean

        With _cfg.Fields

            Dim result As ICustomMethodResult
            Dim success As Boolean = True

            ' Returns False when the custom PostSave reports failure, showing its message only
            ' when it has one. A failure without a message returns False silently.
            result = _cfg.CustomMethods.PostSave(Nothing, Nothing, False, False)
            If Not result.Success Then
                success = False
                If result.HasMessage Then
                    MessageBoxHelper.ShowOK(result.UserMessage, False)
                End If
            End If

            Return success

        End With

    End Function


    Friend Function PreSave() As Boolean

        With _cfg.Fields

            Dim result As ICustomMethodResult
            Dim success As Boolean = True

            ' A False result from the custom PreSave stops the save handler before the data binder
            ' writes anything. The user sees the custom message only when HasMessage is True.
            result = _cfg.CustomMethods.PreSave(Nothing, Nothing, False)
            If Not result.Success Then
                success = False
                If result.HasMessage Then
                    MessageBoxHelper.ShowOK(result.UserMessage, False)
                End If
            End If

            Return success

        End With

    End Function
#End Region

End Class
End Namespace
