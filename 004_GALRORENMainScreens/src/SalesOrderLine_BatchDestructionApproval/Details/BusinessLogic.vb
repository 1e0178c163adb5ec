' Drives a screen that lists sales order lines matching a set of filters and lets the user approve
' all of them for destruction in one call, open related import screens, and save inline grid
' edits. Each filter change reloads its dependent lookup lists, discards the cached grid data,
' hides the content panel until Filter is clicked, and then recomputes the screen State.
' RefreshState turns that State into per-control permissions. Main_RefreshControlPermissions locks
' the rest of the application while the grid or binder holds unsaved changes. All shared state
' (fields, cache, flags, binder) lives on the Configuration passed to the constructor.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_BatchDestructionApproval.Details

    ''' <summary>
    ''' Every handler reaches controls, data binder, cache flags and custom hooks through the single
    ''' Configuration instance, so the class keeps almost no state of its own beyond the State
    ''' snapshot and the static dirty flag in Main_RefreshControlPermissions.
    ''' </summary>
    Public Class BusinessLogic

        'Get the State from the current IN-MEMORY data
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' Set once in the constructor and never replaced; every method dereferences it, so the
        ''' class cannot be used before construction with a non-null Configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Revision "

        ''' <summary>
        ''' Only stores the configuration; no controls or data are touched here, so fields, grid and
        ''' binder must already be reachable through it when the first event arrives.
        ''' </summary>
        Public Sub New(config As Configuration)

            _cfg = config

        End Sub

#End Region

#Region " ControlEvents "

        ''' <summary>
        ''' Opens the batch destruction details screen with default spawn parameters; nothing from
        ''' this screen's filters or grid is passed on, and the False argument is forwarded to
        ''' OpenScreen as given.
        ''' </summary>
        Public Sub VIEWSALESORDERLINE_BATCHDESTRUCTIONBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_BatchDestruction.Details.Configuration), New Screens.SalesOrderLine_BatchDestruction.Details.SpawnParameters(), False)

            End With

        End Sub

        ''' <summary>
        ''' Runs a two-step flow: a modal Excel import editor seeded with this screen's ClientID,
        ''' then, only if that dialog returns a client, the destruction approval import details
        ''' screen for that client.
        ''' </summary>
        Public Sub EDITEXCELIMPORT_DESTRUCTIONAPPROVALBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                ' OpenDialog blocks until the editor closes; its Fields object is cast to the
                ' editor's Fields type so the ClientID the editor ended with can be read back.
                Dim newScreenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ExcelImport_DestructionApproval.Editor.Configuration), New Screens.ExcelImport_DestructionApproval.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})

                Dim newScreenDataFields As Screens.ExcelImport_DestructionApproval.Editor.Fields = CType(newScreenResult.Fields, Screens.ExcelImport_DestructionApproval.Editor.Fields)

                ' Both conditions are needed: a cancelled dialog never opens the import screen,
                ' and a non-cancelled dialog that left ClientID empty also stops here, so the
                ' import screen is never opened without a client.
                If newScreenResult.Result <> System.Windows.Forms.DialogResult.Cancel AndAlso newScreenDataFields.ClientID.HasValue Then
                    MainForm.OpenScreen(GetType(Screens.DestructionApprovalImport.Details.Configuration), New Screens.DestructionApprovalImport.Details.SpawnParameters() With {.ClientID = newScreenDataFields.ClientID}, False)
                End If

            End With

        End Sub

        ''' <summary>
        ''' Unlike the Excel import button this opens the import details screen directly with the
        ''' current ClientID; RefreshState disables this button when there is no ClientID or no
        ''' existing import, so that case is normally blocked before the click.
        ''' </summary>
        Public Sub EDITDESTRUCTIONAPPROVALIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                App.MainForm.OpenScreen(GetType(Screens.DestructionApprovalImport.Details.Configuration), New Screens.DestructionApprovalImport.Details.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID}, False)

            End With

        End Sub

        ''' <summary>
        ''' Gives the custom method a chance to veto the batch approval before it runs; only when
        ''' the hook succeeds does the approval, with its own confirmation prompt, go ahead.
        ''' </summary>
        Public Sub Main_AddSalesOrderLine_BatchDestructionApprovalButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Try

                    ' A failed result stops the approval; its message, if any, is shown first, so
                    ' a hook can cancel silently by returning failure without a message.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_ADDSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON_PreNav(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                        Return
                    End If

                Catch exception As System.Exception

                    ' An exception thrown inside the custom hook is logged with the source path
                    ' and method name and then swallowed, and the approval is skipped rather than
                    ' run after a broken pre-check.
                    MainForm.LogCustomMethodException(exception, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", NameOf(Main_AddSalesOrderLine_BatchDestructionApprovalButton_Click))
                    Return

                End Try

                ' Called through the configuration's BusinessLogic reference; its Boolean result
                ' is ignored here because the approval routine already shows errors and refreshes
                ' the screen itself.
                _cfg.BusinessLogic.SalesOrderLine_ApproveAllForDestruction()


            End With

        End Sub

#End Region

#Region " Keys "

        ''' <summary>
        ''' Maps keyboard shortcuts onto the same buttons the user could click: F12 and F11 only
        ''' move focus to Save and Cancel, Alt or Ctrl with S, C, F or L also run the handler, and
        ''' F4 highlights whichever filter panel toggle applies. The ElseIf chain means one key
        ''' press triggers at most one action.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    ' The focus-only shortcuts act just on the Main tab; on any other tab the
                    ' Select Case has no branch and the key does nothing.
                    If e.KeyCode = Keys.F12 Then

                        Select Case .Fields.Tabs.SelectedTab

                            Case "Main"
                                _cfg.Fields.MainSaveButton.Select()

                        End Select

                    ElseIf (e.Alt Or e.Control) AndAlso e.KeyCode = Keys.S Then

                        ' The permission check mirrors the Save button's visible state, so the
                        ' shortcut cannot save while the button is disabled or hidden;
                        ' MainSaveButton_Click repeats the same check, so a direct call is also
                        ' refused.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then

                            Select Case .Fields.Tabs.SelectedTab

                                Case "Main"
                                    .Fields.MainSaveButton.Select()
                                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                                Case Else

                            End Select

                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        Select Case .Fields.Tabs.SelectedTab

                            Case "Main"
                                _cfg.Fields.MainCancelButton.Select()

                        End Select

                    ElseIf (e.Alt Or e.Control) AndAlso e.KeyCode = Keys.C Then

                        ' Cancel through the keyboard calls CancelButton_Click, which simply
                        ' refreshes the screen; the check keeps Alt or Ctrl plus C from discarding
                        ' data while the Cancel button is disabled, i.e. while nothing is dirty.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then

                            Select Case .Fields.Tabs.SelectedTab

                                Case "Main"
                                    .Fields.MainCancelButton.Select()
                                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                                Case Else

                            End Select

                        End If

                    ElseIf e.KeyCode = Keys.F4 Then

                        ' A zero-width expanded filter column means the panel is currently
                        ' collapsed, so the expand button is highlighted; any other width
                        ' highlights the collapse button. F4 only highlights and does not toggle
                        ' the panel itself.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

                            _cfg.Fields.FilterPanelExpandButton.Highlight()

                        Else

                            _cfg.Fields.FilterPanelCollapseButton.Highlight()

                        End If

                    ElseIf (e.Alt Or e.Control) AndAlso e.KeyCode = Keys.F Then

                        ' Filtering is only allowed when the button is editable; the filter value
                        ' handlers set it to Disabled whenever Filters_IsValid fails, so the
                        ' shortcut respects incomplete filters the same way the button does.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                    ElseIf (e.Alt Or e.Control) AndAlso e.KeyCode = Keys.L Then

                        ' Clearing runs the same ClearFilterButton_Click as the button, including
                        ' the reset of the date picker to the system date and a full screen
                        ' refresh.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch exception As Structures.ScreenDataException

                ' A ScreenDataException carries its own parameter text and user message, which are
                ' passed on; other exceptions are passed with those arguments left empty.
                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "KeyDown")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "KeyDown")

            Finally

                ' Both catch blocks only flag the screen for abort; the critical-error handling
                ' runs here so it happens exactly once whichever catch fired.
                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

#End Region

#Region " Grid "

        ''' <summary>
        ''' Loads grid data lazily: the grid structure is built on the first call only, and data is
        ''' reloaded when the screen is not yet initialised, the grid holds edits, or the cached
        ''' grid data is no longer valid. Otherwise the grid is left as it is.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

            ' Initialise the MainTab grid only if it has not already been initialised

            If Not _cfg.Fields.Grid.IsInitialised Then

                ' Initialise must run before Refresh_Grid so the binder has columns to fill; the
                ' IsInitialised check stops a second call from rebuilding the grid.
                _cfg.Fields.Grid.Initialise()

            End If

            ' If we need to refresh any of the grids on the MainTab...
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                ' Refresh the Grid
                _cfg.DataBinder.Refresh_Grid()

                ' Control Permissions when refreshing a grid
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable

            Else

                ' No Grid data refreshed here

            End If

        End Sub

        ''' <summary>
        ''' After any row change the row's validity flag is stored in COLUMN_ISVALID, which
        ''' Grid_IsValid later scans, and the permissions are re-evaluated so Save and Cancel follow
        ''' the new dirty and valid state.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' With a null row there is nothing to mark, but the permission refresh below still
                ' runs so the buttons reflect the grid's current dirty state.
                If Not row Is Nothing Then

                    ' Set whether the new Row is valid
                    row(.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

                Else

                End If

                ' Refresh the Permissions associated with the Grid
                _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.GridEditInline, _cfg.Fields.Grid.Name)

            End With

        End Sub

        ''' <summary>
        ''' Keeps the IsSelected tick box in step with edits: editing any other cell ticks the row,
        ''' unticking a row clears its changed marker, and when no row remains ticked the grid is
        ''' marked clean again.
        ''' </summary>
        Public Sub Grid_CellValueChanged(sender As System.Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' Refresh the Grid and Permissions
                Grid_GridChanged(sender, row)

                ' Grid_GridChanged is called first so validity and permissions are updated even
                ' when row is null and the selection logic below is skipped.
                If Not row Is Nothing Then

                    ' Is there any row selected in the grid?
                    If column Is .Grid_Columns.IsSelected Then
                        ' Unticking drops COLUMN_HASCHANGED, so an unticked row no longer counts
                        ' as changed even if its other cells were edited.
                        If row(.Grid_Columns.IsSelected) = False Then
                            row(.Grid_Columns.COLUMN_HASCHANGED) = False
                        End If
                    Else
                        ' Select the row entirely
                        row(.Grid_Columns.IsSelected) = True
                    End If

                    ' Example: two rows ticked, the user unticks both; the filter on IsSelected =
                    ' True returns no rows, IsDirty is reset to False and the refresh disables
                    ' Save and Cancel and unlocks the rest of the application.
                    If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(.Grid.Data, .Grid_Columns.IsSelected.ColumnName, True)) Then
                        .Grid.IsDirty = False
                        _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.GridEditInline, _cfg.Fields.Grid.Name)
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Opens a details screen for the clicked row according to the grid button name; buttons
        ''' not listed in the Select Case are ignored.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    Case GRID_EDITASSETBUTTON

                        If row(.Grid_Columns.SalesOrderLineID) IsNot Nothing Then

                            ' The asset screen is opened with the row's AssetID converted by CInt,
                            ' so the row must hold a value that converts to an integer.
                            App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters() With {.AssetID = CInt(row(Fields.Grid_Columns.AssetID))})

                        End If

                    Case GRID_EDITSALESORDERBUTTON

                        If row(.Grid_Columns.SalesOrderLineID) IsNot Nothing Then

                            ' Same guard as the asset button; the sales order screen is opened
                            ' with the row's SalesOrderID.
                            App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = CInt(row(Fields.Grid_Columns.SalesOrderID))})

                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Shows the save error stored on a row when its error column is clicked, and only when the
        ''' row's error flag is set; clicks on any other column do nothing.
        ''' </summary>
        Friend Sub Grid_RowClick(Sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                If column.Equals(.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row(.Grid_Columns.COLUMN_ERRORFLAG)) Then

                    ' An empty error text still gets a message box, so clicking the error icon
                    ' always answers the user.
                    If row(.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then

                        MessageBoxHelper.ShowOK(CStr(row(.Grid_Columns.COLUMN_ERRORTEXT)))

                    Else

                        MessageBoxHelper.ShowOK("The error message could not be retrieved")

                    End If

                End If

            End With

        End Sub

#End Region

#Region " Filter "

        ''' <summary>
        ''' Applies the current filter values: the cached grid data is discarded and
        ''' IsFilterButtonClicked is set before Refresh, so the refresh reads fresh data for the new
        ''' filters instead of the old cache.
        ''' </summary>
        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                ' Clear the previously selected cachemanager data as new filters are to be applied
                Grid_DATA.CacheItem = Nothing

                ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                ' it is used for
                _cfg.IsFilterButtonClicked = True

                ' Refresh the screen with this new information
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Resets every filter control and the spawn parameters, then refreshes with
        ''' IsFilterButtonClicked False so the refresh treats the filters as empty rather than
        ''' applying the values just reset.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                ' Clear the previously selected cachemanager data as new filters are to be applied
                Grid_DATA.CacheItem = Nothing

                ' Set the Filter Details to an empty Spawn Parameters
                _cfg.SpawnParameters = New SpawnParameters

                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                ' The approval date filter is reset to APSV.SysDate rather than to Nothing, so
                ' after a clear the date filter still holds a value.
                .DestructionApprovedDateFilterDatePicker.Value = APSV.SysDate
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                .StockCageStockLocationNameFilterTextBox.Value = Nothing
                ' SalesOrderID is kept in a field separate from the selector's display text, so
                ' both have to be cleared.
                .SalesOrderID = Nothing
                .SalesOrderIDFilterSelector.Value = Nothing
                .OriginatorClientIDFilterComboBox.SelectedValue = Nothing
                .FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetSerialNoFilterTextBox.Value = Nothing
                .AssetStatusIDFilterComboBox.SelectedValue = Nothing
                .CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .ManufacturerIDFilterComboBox.SelectedValue = Nothing
                .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                .CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing

                ' IMPORTANT:
                ' The filter button clicked must not be flagged
                ' as all the filter values should be considered to be empty
                _cfg.IsFilterButtonClicked = False

                ' Refresh the screen with this new information
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' After collapsing, focus moves to the first control in the content panel so the keyboard
        ''' user is not left on a hidden filter control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)

            ' Collapse the filter panel
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Once collapsed, focus is now back on the content panel first available control
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter control instead.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)

            ' Expand the filter panel
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            ' Once expanded, focus is now back on the content panel first filter control
            _cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' Opens the sales order selector limited to the currently chosen consignment client and,
        ''' unless cancelled, stores the chosen order's ID and display name into the filter.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_Button_Click(sender As System.Object, e As System.EventArgs)

            Dim parameters As Screens.SalesOrder.Selector.SpawnParameters
            Dim newScreenResult As ScreenResult

            With _cfg.Fields

                ' Set the parameter object and load the screen
                parameters = New Screens.SalesOrder.Selector.SpawnParameters() With {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing}
                ' The selector receives the consignment client and no preselected order, so a
                ' client change (which clears SalesOrderID) narrows the next pick.
                newScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), parameters)

                ' On Cancel both the stored ID and the displayed text stay as they were.
                If newScreenResult.Result <> System.Windows.Forms.DialogResult.Cancel Then
                    ' The ID goes into the SalesOrderID field passed to the approval proc, while
                    ' the readable full name goes into the selector box, so the two must be set
                    ' together.
                    .SalesOrderID = CType(newScreenResult.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderID
                    .SalesOrderIDFilterSelector.Value = CType(newScreenResult.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderFullName
                End If

            End With

        End Sub

        ''' <summary>
        ''' The consignment client drives two dependants: any chosen sales order is dropped because
        ''' the selector is scoped by client, and the service contract list is reloaded for the pair
        ''' of asset type and client. Then the grid cache is discarded and State refreshed.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' Filters_IsValid is recomputed on every change; this Modal setting disables
                    ' the Filter button while the filter set is incomplete or invalid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' The sales order chosen under the old client is cleared, and the selector
                    ' button is made editable again through its dependency permission.
                    .SalesOrderID = Nothing
                    .SalesOrderIDFilterSelector.Value = Nothing
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable

                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing

                    ' Service contracts are looked up only when both asset type and consignment
                    ' client are set; with either missing the combo is cleared and hidden, so a
                    ' contract cannot be chosen without both.
                    If .AssetTypeIDFilterComboBox.SelectedValue.HasValue AndAlso .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

                        FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)

                        If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then

                            Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)

                        Else

                            ' WFSV.IsSuppressEvents is raised only for the duration of Initialize
                            ' and lowered straight after.
                            WFSV.IsSuppressEvents = True
                            .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                            WFSV.IsSuppressEvents = False
                            .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable

                        End If

                    Else

                        ' Clearing and hiding here means ServiceContractIDFilterComboBox holds no
                        ' value whenever asset type or client is missing.
                        .ServiceContractIDFilterComboBox.Clear()
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden

                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for

                    ' (UNLESS THIS IS THE FIRST INITIAL LOAD OF THE SCREEN)

                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' Run the custom method event for changing (custom behaviour can be added here)
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender, e)

                    ' A custom result flagged as a ScreenDataException is rethrown so the catch
                    ' below aborts the screen; a plain message is only shown and handling
                    ' continues.
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                    ElseIf _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    ' This is the secondary-level approach to handle dependencies unique to the sub apps
                    ' State change information could be refreshed here  
                    ' This should cater for all the other instances where the filter panel has not been applied

                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                ' Each filter handler ends with this same catch pattern: the exception goes to
                ' SetAbortAndClose with the handler's name, and the finally block decides whether
                ' the screen fails.
                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Asset type drives both the asset model list and, together with consignment client, the
        ''' service contract list; both dependants lose their current selection before being
        ''' reloaded or hidden.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Refresh the AssetModelID_CACHEITEM
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing

                    ' With no asset type the model combo is cleared and hidden, so a model filter
                    ' cannot outlive the type it belongs to.
                    If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
                        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                            Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                        Else
                            WFSV.IsSuppressEvents = True
                            .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                            WFSV.IsSuppressEvents = False
                            .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable
                        End If
                    Else
                        .AssetModelIDFilterComboBox.Clear()
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden
                    End If

                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing

                    ' Identical to the consignment client handler's lookup, so either of the two
                    ' changing reloads service contracts from the current pair.
                    If .AssetTypeIDFilterComboBox.SelectedValue.HasValue AndAlso .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

                        FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)

                        If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then

                            Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)

                        Else

                            WFSV.IsSuppressEvents = True
                            .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                            WFSV.IsSuppressEvents = False
                            .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable

                        End If

                    Else

                        .ServiceContractIDFilterComboBox.Clear()
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden

                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Follows the common filter pattern with no dependants: revalidate the Filter button, drop
        ''' cached grid data, hide results once initialised, and refresh State.
        ''' </summary>
        Public Sub DestructionApprovedDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "DestructionApprovedDateFilterDatePicker_ValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "DestructionApprovedDateFilterDatePicker_ValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Any change of location leaves both stock location name text boxes empty, since each box
        ''' is cleared on both branches of the HasValue test, and the chosen location is passed to
        ''' FilterAutoPopulateHelper.
        ''' </summary>
        Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' When no location is chosen RefreshState also hides both name boxes through
                    ' HasNoLocationIDFilter.
                    If Not .LocationIDFilterComboBox.SelectedValue.HasValue Then
                        .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                    End If

                    If .LocationIDFilterComboBox.SelectedValue.HasValue Then
                        .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                    End If

                    If Not .LocationIDFilterComboBox.SelectedValue.HasValue Then
                        .StockCageStockLocationNameFilterTextBox.Value = Nothing
                    End If

                    If .LocationIDFilterComboBox.SelectedValue.HasValue Then
                        .StockCageStockLocationNameFilterTextBox.Value = Nothing
                    End If

                    ' The selected value, which may be Nothing, is handed to
                    ' FilterAutoPopulateHelper as its LocationID.
                    FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change: revalidate, discard cache, hide content after initialisation,
        ''' refresh State.
        ''' </summary>
        Public Sub HandlingUnitStockLocationNameFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "HandlingUnitStockLocationNameFilterTextBox_TextChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "HandlingUnitStockLocationNameFilterTextBox_TextChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same standard filter change handling as the handling unit name box.
        ''' </summary>
        Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "StockCageStockLocationNameFilterTextBox_TextChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "StockCageStockLocationNameFilterTextBox_TextChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Fires when the selector text changes, whether by typing or when the selector dialog
        ''' writes the chosen order's name.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling; no dependent controls are reloaded for the originator
        ''' client.
        ''' </summary>
        Public Sub OriginatorClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "OriginatorClientIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "OriginatorClientIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling for the asset match type.
        ''' </summary>
        Public Sub FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling; the serial number text is passed to the approval proc
        ''' through CStr.
        ''' </summary>
        Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling for asset status.
        ''' </summary>
        Public Sub AssetStatusIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetStatusIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetStatusIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling for the composite owner client.
        ''' </summary>
        Public Sub CompositeOwnerClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "CompositeOwnerClientIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "CompositeOwnerClientIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling; the model list itself is reloaded by the asset type
        ''' handler, not here.
        ''' </summary>
        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling for manufacturer.
        ''' </summary>
        Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling; this combo is cleared and hidden by the asset type and
        ''' consignment client handlers when either is missing.
        ''' </summary>
        Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Standard filter change handling for critical failure category.
        ''' </summary>
        Public Sub CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Clear the previously selected cachemanager data as new filters are to be applied
                    Grid_DATA.CacheItem = Nothing

                    ' Flag a user click on filter button to indicate that the filter criteria is now meant to be applied everywhere
                    ' it is used for
                    If _cfg.IsInitialised Then

                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' The sub-application should take of the selected value here and refresh their criteria
                    RefreshState()

                End With

            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Checks the typed date on leaving the picker against the picker's own MinValue and
        ''' MaxValue; an out-of-range date is reported and reset to Nothing. A null value skips both
        ''' checks.
        ''' </summary>
        Public Sub DestructionApprovedDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Value needs to be greater than the minimum allowed value 
                If .DestructionApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso .DestructionApprovedDateFilterDatePicker.Value < CType(.DestructionApprovedDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then
                    ' The limit is shown as dd/MM/yyyy, e.g. a MinValue of 1 January 2000 reads
                    ' "cannot be before 01/01/2000".
                    MessageBoxHelper.ShowOK(String.Format("'Destruction Approved Date' cannot be before {0:dd/MM/yyyy}", CType(.DestructionApprovedDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).MinValue), False)
                    .DestructionApprovedDateFilterDatePicker.Value = Nothing
                End If

                ' Value needs to be less than the maximum allowed value 
                If .DestructionApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso .DestructionApprovedDateFilterDatePicker.Value > CType(.DestructionApprovedDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Destruction Approved Date' cannot be after {0:dd/MM/yyyy}", CType(.DestructionApprovedDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue), False)
                    .DestructionApprovedDateFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

#End Region

#Region " Permissions "

        ''' <summary>
        ''' Sets screen-wide permissions from the dirty state. The large block runs only when
        ''' dirtiness flips: on becoming dirty it locks other windows, menus and filters; on
        ''' becoming clean it unlocks them. Save and Cancel are recomputed on every call.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Dim modalPermissionType As RalnoRo.WinForms.Security.PermissionType
            Dim dependencyPermissionType As RalnoRo.WinForms.Security.PermissionType

            With _cfg.Fields

                ' Has the data been modified since the screen was last painted? - basically any data change will result in this becoming TRUE
                Dim newIsDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Dirty means either the data binder or the grid holds changes; either one alone
                ' locks the screen.
                If _cfg.Fields.Grid.IsDirty Then
                    newIsDirty = True
                End If

                ' Static keeps the last dirty value between calls on this instance; it starts
                ' False, so a first call with clean data skips the lock block, and repeated calls
                ' with the same state do no work.
                Static oldIsDirty As Boolean 'persist over multiple calls - needed for the logic to work

                Dim isValid As Boolean = True
                If Not Grid_IsValid() Then isValid = False

                ' Example: the user edits a cell, newIsDirty True versus stored False, so the lock
                ' block runs once; further edits leave both True and skip it until saving or
                ' cancelling brings newIsDirty back to False.
                If newIsDirty <> oldIsDirty Then

                    oldIsDirty = newIsDirty

                    ' Now the IsModal property is set to any changes in data
                    App.MainForm.IsModal = newIsDirty

                    ' Dirty hides modal-controlled items and disables dependent buttons, so the
                    ' user cannot filter, navigate or open other screens while edits are pending.
                    If newIsDirty Then
                        modalPermissionType = Security.PermissionType.Hidden
                        dependencyPermissionType = Security.PermissionType.Disabled
                    Else
                        modalPermissionType = Security.PermissionType.Editable
                        dependencyPermissionType = Security.PermissionType.Editable
                    End If

                    ' Set the permissions for all other Screens
                    App.MainForm.SetNonActiveWindows(modalPermissionType)

                    ' Set the permissions for Main Menu
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                    ' Set the permissions for TopMenu 
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                    ' Filter Panel
                    .ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .DestructionApprovedDateFilterDatePicker.ControlPermissions.ModalPermissionType = modalPermissionType
                    .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .StockCageStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .SalesOrderIDFilterSelector.ControlPermissions.ModalPermissionType = modalPermissionType
                    ' Unlike the other filter controls, the selector button takes the dependency
                    ' value, so it is disabled rather than hidden while dirty.
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = dependencyPermissionType
                    .OriginatorClientIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .AssetSerialNoFilterTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .AssetStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .CompositeOwnerClientIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .ServiceContractIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType

                    ' Filter Panel buttons
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = dependencyPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = dependencyPermissionType

                    ' Screen buttons
                    .ViewSalesOrderLine_BatchDestructionButton.ControlPermissions.ModalPermissionType = dependencyPermissionType
                    .EditExcelImport_DestructionApprovalButton.ControlPermissions.ModalPermissionType = dependencyPermissionType
                    .EditDestructionApprovalImportButton.ControlPermissions.ModalPermissionType = dependencyPermissionType

                    ' Do we go into EDIT mode?
                    Select Case userInteractionType
                        ' For inline grid edits the grid's own permission is left alone so the
                        ' user can keep editing the rows that made it dirty.
                        Case UserInteractionType.GridEditInline

                            ' Row was added/edited/deleted

                        Case UserInteractionType.OpenForm

                            .Grid.ControlPermissions.ModalPermissionType = modalPermissionType

                        Case UserInteractionType.GridOpenForm

                            .Grid.ControlPermissions.ModalPermissionType = modalPermissionType

                    End Select

                    ' MainTab
                    .Main_AddSalesOrderLine_BatchDestructionApprovalButton.ControlPermissions.ModalPermissionType = dependencyPermissionType

                    ' Grid button permissions 
                    Fields.Grid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = modalPermissionType

                End If

                ' Example: dirty but one row has COLUMN_ISVALID False gives Save disabled and
                ' Cancel enabled, so the user can only discard until the row is valid.
                If newIsDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' MainCancelButton
                If newIsDirty Then
                    ' Cancel depends on dirtiness only, not validity, so invalid edits can always
                    ' be discarded.
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' Grids
                .Grid.ApplyPermissionType()


            End With

        End Sub

#End Region

#Region " Grid Validation "

        ''' <summary>
        ''' Returns False if any loaded row is flagged invalid; a disabled grid or one with no data
        ''' counts as valid, and a dirty grid additionally has its current row checked.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean

            ' Does the grid contain valid data?

            With _cfg.Fields

                ' A disabled grid cannot be edited, so it never blocks Save.
                If .Grid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled OrElse .Grid.Data Is Nothing Then

                    Return True

                Else

                    ' First check the existing data
                    If Linq.Enumerable.Any(.Grid.Data.AsEnumerable, Function(row) (Not CBool(row.Field(Of Boolean?)(.Grid_Columns.COLUMN_ISVALID.ColumnName)))) Then
                        ' Row flags written by Grid_GridChanged are checked first, so one bad row
                        ' anywhere fails the whole grid.
                        Return False
                    ' Only a dirty grid has its current row checked, since an unsaved row may not
                    ' yet have its flag written.
                    ElseIf .Grid.IsDirty Then
                        ' Then check the current (latest) grid value
                        ' Only check data in a non saved state
                        Return Grid_RowIsValid(.Grid.CurrentRow)
                    End If

                    Return True

                End If

            End With

        End Function

        ''' <summary>
        ''' A row is valid whenever it exists; only a null row fails, as the grid has no other row
        ''' rules.
        ''' </summary>
        Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

            With _cfg.Fields

                If row Is Nothing Then
                    Return False
                Else
                    'Row with no new properties
                    Return True
                End If

            End With

        End Function

#End Region

#Region " State "

        ''' <summary>
        ''' Builds the State snapshot from current values: whether an import exists or is absent,
        ''' whether ClientID is missing, whether cached grid data is null or empty, and whether no
        ''' location is chosen.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                ' ExactMatch with True treats a null flag as not set. Because filter handlers
                ' clear Grid_DATA.CacheItem before calling RefreshState, the no-grid-data flag is
                ' True after any filter change until the grid is reloaded.
                Return New State(GeneralHelpers.ExactMatch(.HasDestructionApprovalImport, True), Not .ClientID.HasValue, GeneralHelpers.ExactMatch(.HasNoDestructionApprovalImport, True), Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data), Not .LocationIDFilterComboBox.SelectedValue.HasValue)

            End With

        End Function

        ''' <summary>
        ''' Recomputes State and reapplies permissions for the state-driven controls in three
        ''' passes: reset every state permission, set the ones the new State restricts, then apply
        ''' all of them. Skipping the reset would leave restrictions from an earlier State in place.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' Needed to re-initialise AFTER data has been inserted into the DATABASE
                    ' Get the new State based on the fresh retrieved data
                    _currentState = GetState()

                    ' Reset the permissions down to defaults for the state the screen is in so it can be re-modified from this point on
                    .MainTab.ControlPermissions.ResetState()
                    ' Reset must cover every control touched below, otherwise a restriction set on
                    ' an earlier call would survive once its condition cleared.
                    .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ResetState()
                    .StockCageStockLocationNameFilterTextBox.ControlPermissions.ResetState()
                    .EditExcelImport_DestructionApprovalButton.ControlPermissions.ResetState()
                    .EditDestructionApprovalImportButton.ControlPermissions.ResetState()
                    .Main_AddSalesOrderLine_BatchDestructionApprovalButton.ControlPermissions.ResetState()

                    ' Both stock location name boxes are hidden when no location is chosen,
                    ' matching the location handler clearing their text.
                    If _currentState.HasNoLocationIDFilter Then
                        .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    Else

                    End If

                    If _currentState.HasNoLocationIDFilter Then
                        .StockCageStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    Else

                    End If

                    ' The Excel import button is disabled if an import already exists or no
                    ' ClientID is set; either condition alone is enough because both set Disabled.
                    If _currentState.HasDestructionApprovalImport Then
                        .EditExcelImport_DestructionApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    Else

                    End If

                    ' The edit import button is disabled when ClientID is missing or when there is
                    ' no import to edit.
                    If _currentState.HasNoClientID Then
                        .EditExcelImport_DestructionApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    Else

                    End If

                    If _currentState.HasNoClientID Then
                        .EditDestructionApprovalImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    Else

                    End If

                    If _currentState.HasNoDestructionApprovalImport Then
                        .EditDestructionApprovalImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    Else

                    End If

                    ' Example: after a filter change the cache is Nothing, HasNoGridData is True
                    ' and the approve button is disabled, so an approval cannot run against
                    ' filters whose results were never shown.
                    If _currentState.HasNoGridData Then
                        .Main_AddSalesOrderLine_BatchDestructionApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    Else

                    End If

                    ' Then apply them again for the new state  
                    .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                    ' Applying turns the state value combined with the modal and dependency values
                    ' into the control's effective permission.
                    .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                    .EditExcelImport_DestructionApprovalButton.ControlPermissions.ApplyPermissionType()
                    .EditDestructionApprovalImportButton.ControlPermissions.ApplyPermissionType()
                    .Main_AddSalesOrderLine_BatchDestructionApprovalButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()

                End With


            Catch exception As Structures.ScreenDataException

                _cfg.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "RefreshState")

            Catch exception As Exception

                _cfg.SetAbortAndClose(exception, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", "RefreshState")

            Finally

                If _cfg.IsAbortAndClose Then

                    App.MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Saves grid edits when Save is editable: a custom pre-save hook may veto, then the grid
        ''' is saved and either the whole screen refreshes or only the grid reloads with an error
        ''' summary.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
            Dim isSuccessfulClose As Boolean
            Dim isSuccessfulRefresh As Boolean

            isSuccessfulClose = True
            isSuccessfulRefresh = True

            With _cfg.Fields

                ' Guards both the button and the keyboard path; when Save is not editable the
                ' method does nothing.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then

                    ' Optional custom method call
                    Try
                        ' A failed pre-save result stops the save, showing the hook's message if
                        ' it has one; an exception in the hook is logged and also stops the save.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then
                                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                            End If
                            Return
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", NameOf(MainSaveButton_Click))
                        Return
                    End Try

                    If isSuccessfulClose Then

                        ' Try to save

                        ' If there's more than 1 table of data on the tab, you'll need to run the appropriate SAVE function for each one over here
                        If isSuccessfulRefresh Then
                            ' Grid_Save returns False on failure; per-record outcome is read
                            ' afterwards from IsPartialSuccess, HasError and ErrorCount on the
                            ' grid.
                            isSuccessfulRefresh = _cfg.DataBinder.Grid_Save()
                        End If

                        If .Grid.IsPartialSuccess Then
                            ' Save worked but only for SOME records
                        End If
                        ' Example: three records fail, giving "3 record(s) could not be saved...";
                        ' on full success the message is cleared so a stale one is not shown
                        ' later.
                        If .Grid.HasError Then
                            ' Save failed for one or more records
                            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                        Else
                            ' Save worked for ALL records
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    ' A reported success refreshes the whole screen, resetting dirty state and
                    ' cache.
                    If isSuccessfulClose AndAlso isSuccessfulRefresh Then
                        _cfg.Refresh()
                    ElseIf isSuccessfulClose Then
                        ' On failure only the grid is reloaded, so row error flags and texts can
                        ' be inspected through the error column, and the summary is shown when
                        ' records failed.
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    Else

                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Discards pending edits by refreshing the whole screen from the data source.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                _cfg.Refresh()

            End With

        End Sub

#End Region

#Region "Cancel"

        ''' <summary>
        ''' When focus leaves the grid, a new row still in progress is removed if Grid_RowIsValid
        ''' rejects it, so an incomplete new row does not linger.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As System.EventArgs)

            With _cfg.Fields

                ' CurrentRow(False) is checked for Nothing first so that IsNewRow and validation
                ' are only evaluated on an existing row.
                If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow) Then
                    .Grid.DeleteCurrentRow()
                End If

            End With

        End Sub

#End Region

#Region " Factory "

        ''' <summary>
        ''' Asks for confirmation, then sends the current filter values to the batch approval proc
        ''' so it applies to every line matching them, shows any error, and always refreshes the
        ''' screen. Returns False on refusal or failure.
        ''' </summary>
        Friend Function SalesOrderLine_ApproveAllForDestruction() As Boolean

            With _cfg.Fields
                ' The count comes from the rows now loaded in the grid; e.g. with 12 rows the
                ' prompt asks to approve 12 Asset(s), while the proc itself receives the filter
                ' values rather than row IDs.
                Dim details As String = String.Format("Are you sure you want to approve {0} Asset(s) for destruction?", .Grid.Data.Rows.Count)

                If Not String.IsNullOrEmpty(details) AndAlso MessageBoxHelper.ShowYesNo(details) = System.Windows.Forms.DialogResult.No Then
                    Return False
                End If

                Dim Success As Boolean = True

                Dim result As DAL.Framework.ProcResult

                ' Arguments are positional and must stay in the proc's order; SalesOrderID comes
                ' from the stored field, not the selector text, and text boxes pass through CStr
                ' so an empty box becomes Nothing.
                result = APSV.DataLayer.SalesOrderLine_ApproveAllForDestruction.Execute(.AssetModelIDFilterComboBox.SelectedValue, CStr(.AssetSerialNoFilterTextBox.Value), .AssetStatusIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .FilterAssetMatchTypeIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .ManufacturerIDFilterComboBox.SelectedValue, .SalesOrderID, CStr(.StockCageStockLocationNameFilterTextBox.Value), .ServiceContractIDFilterComboBox.SelectedValue, .DestructionApprovedDateFilterDatePicker.Value, Nothing, CStr(.HandlingUnitStockLocationNameFilterTextBox.Value), .CriticalFailureCategoryIDFilterComboBox.SelectedValue, .CompositeOwnerClientIDFilterComboBox.SelectedValue)
                If Not result.Success Then
                    Success = False
                    ' Only non-validation failures are logged as errors; validation failures just
                    ' show their user message below.
                    If result.IsNotValidation Then
                        My.Forms.MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_BatchDestructionApproval\SalesOrderLine_BatchDestructionApproval.Details\BusinessLogic.vb", NameOf(SalesOrderLine_ApproveAllForDestruction))
                    End If

                    ' Display the user error message returned from the proc
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If

                ' Refresh runs after both success and failure so the grid and State show what the
                ' proc changed.
                _cfg.Refresh()

                Return Success

            End With

        End Function

#End Region

    End Class

End Namespace
