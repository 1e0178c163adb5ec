' Runs a screen that lists sales order lines for undoing dispatch approval. It covers the filter
' panel, grid editing and validation, control permissions, saving, and navigation to related
' screens. A filter change invalidates the cached grid data, hides the results once the screen is
' initialised, and re-evaluates state. The Filter button then flags the search and calls
' Configuration.Refresh to reload. Grid edits flow from CellValueChanged through GridChanged into
' the permission refresh, which locks or unlocks the rest of the application when the screen's
' dirtiness changes. Save runs a custom pre-save hook, the DataBinder grid save and a post-save
' hook before refreshing. Most handlers route exceptions into the configuration's abort-and-close
' flag and report a critical error afterwards.
#Region " Imports "

Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DEM
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Layout.Interfaces
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DTO
Imports RalnoRo.WinForms.Delegates
Imports GALROREN.Common.Silos
Imports GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval.Details.SalesOrderLine_UndoDispatchApprovalReferenceDataCacheClassItems
Imports GALROREN.Common.DTO.SalesOrderLine_UndoDispatchApproval
Imports RalnoRo.WinForms.Enums

#End Region

Namespace SalesOrderLine_UndoDispatchApproval.Details

    ''' <summary>
    ''' Holds no data of its own apart from the last computed State and the last applied modal flag.
    ''' Everything else is read from or written to the Configuration passed in, including its
    ''' Fields, DataBinder, CustomMethods and the shared cache modules for the grid and filter
    ''' panel.
    ''' </summary>
    Public Class BusinessLogic

#Region " Declarations "

        ''' <summary>
        ''' Shared hub for the whole screen. Fields, DataBinder, CustomMethods, abort flags and
        ''' Refresh all come through it, so every handler depends on it being set by the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration                  'the configuration object
        ''' <summary>
        ''' Written only by RefreshState and exposed read-only through CurrentState.
        ''' RefreshState_SalesOrderLine_UndoDispatchApprovalGrid computes a fresh State locally and
        ''' does not update this field.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Remembers the modal state last pushed to MainForm by the permission refresh. It starts
        ''' as False, so the first time the screen becomes dirty the lock-down block runs. Later
        ''' calls with the same dirtiness skip it.
        ''' </summary>
        Private _isModal As Boolean

        ''' <summary>
        ''' Snapshot from the most recent RefreshState call. It is Nothing until RefreshState has
        ''' run at least once.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Keeps the configuration so that every handler can reach the screen's fields and
        ''' services. No other setup happens here.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config               'set the configuration object
        End Sub

#End Region

#Region " Methods "


        ''' <summary>
        ''' Opens the dispatch order details screen for the dispatch order this screen is bound to.
        ''' RefreshState hides this button while the state's Add flag is set.
        ''' </summary>
        Public Sub EDITDISPATCHORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields

            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrder.Details.Configuration),
                 New GALROREN.Main.Screens.DispatchOrder.Details.SpawnParameters With
                             {.DispatchOrderID = _cfg.Fields.DispatchOrderID})


        End Sub

        ''' <summary>
        ''' Opens the undo-dispatch-approval import editor as a modal dialog for the current
        ''' dispatch order. If it returns with an ID, it then opens the import details screen for
        ''' that ID.
        ''' </summary>
        Public Sub EDITEXCELIMPORT_UNDODISPATCHAPPROVALBUTTON_Click(sender As System.Object, e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields
            Dim subform_result As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.Configuration),
                                                                              New GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.SpawnParameters With
                                                                            {.DispatchOrderID = _cfg.Fields.DispatchOrderID})

            ' The cast runs before the cancel check. The result is only read when the dialog was
            ' not cancelled, so a cancelled dialog never touches its fields.
            Dim result As GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.Fields = DirectCast(subform_result.Fields, GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.Fields)

            ' Both conditions must hold before navigating. The dialog must not be cancelled and
            ' the editor must have produced a DispatchOrderID. A confirmed dialog whose
            ' DispatchOrderID has no value opens nothing.
            If subform_result.Result <> DialogResult.Cancel Then

                If result.DispatchOrderID.HasValue Then
                    MainForm.OpenScreen(GetType(GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.Configuration),
                        New GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.SpawnParameters With
                                    {.DispatchOrderID = result.DispatchOrderID})
                End If
            End If

        End Sub

        ''' <summary>
        ''' Goes straight to the import details screen for the current dispatch order without the
        ''' editor step. RefreshState hides this button when the state's
        ''' HasNoUndoDispatchApprovalImport flag is set.
        ''' </summary>
        Public Sub EDITUNDODISPATCHAPPROVALIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields

            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.Configuration),
                         New GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.SpawnParameters With
                                     {.DispatchOrderID = _cfg.Fields.DispatchOrderID})

        End Sub


        ''' <summary>
        ''' The undo-all action lives entirely in the custom methods. This handler only forwards the
        ''' event and shows any message the custom method returns.
        ''' </summary>
        Public Sub SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton_Click(sender As System.Object, e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields


            Try
                ' An exception from the custom method is logged through MainForm and does not
                ' abort the screen, unlike most handlers in this class. The stored
                ' CustomMethodResult keeps the last outcome on the configuration.
                _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the screen. F11 and F12 move focus to Cancel and Save. Alt+S and
        ''' Alt+C run Save and Cancel. F4 highlights the expand or collapse filter button. Alt+F and
        ''' Alt+L run Filter and Clear Filter.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                ' Select Case True runs only the first case whose expression is True. In each Alt
                ' case the comparison binds tighter than And, so e.Alt And e.KeyCode = Keys.S
                ' reads as e.Alt And (e.KeyCode = Keys.S).
                Select Case True

                    'Handle the Next Tab Control
                    Case e.KeyCode = Keys.F12
                        If _cfg.Fields.Tabs.SelectedTab = "SalesOrderLine_UndoDispatchApproval" Then
                            _cfg.Fields.SalesOrderLine_UndoDispatchApprovalSaveButton.Select()
                        End If

                        'Save Button
                    Case e.Alt And e.KeyCode = Keys.S
                        ' The shortcut needs both the save button's current permission to be
                        ' Permitted and the tab to be selected. A hidden or disabled Save cannot
                        ' be reached from the keyboard.
                        If _cfg.Fields.SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted AndAlso _cfg.Fields.Tabs.SelectedTab = "SalesOrderLine_UndoDispatchApproval" Then
                            _cfg.Fields.SalesOrderLine_UndoDispatchApprovalSaveButton.Select()
                            ' Sender and args are passed as Nothing. The save handler checks the
                            ' button permission again itself, and the custom pre-save and
                            ' post-save methods receive these Nothing values.
                            _cfg.BusinessLogic.SalesOrderLine_UndoDispatchApprovalSaveButton_Click(Nothing, Nothing)
                        End If

                        'Handle the Previous Tab Control
                    Case e.KeyCode = Keys.F11
                        If _cfg.Fields.Tabs.SelectedTab = "SalesOrderLine_UndoDispatchApproval" Then
                            _cfg.Fields.SalesOrderLine_UndoDispatchApprovalCancelButton.Select()
                        End If

                        'Cancel Button
                    Case e.Alt And e.KeyCode = Keys.C
                        If _cfg.Fields.SalesOrderLine_UndoDispatchApprovalCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted AndAlso _cfg.Fields.Tabs.SelectedTab = "SalesOrderLine_UndoDispatchApproval" Then
                            _cfg.Fields.SalesOrderLine_UndoDispatchApprovalCancelButton.Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                        'Expand Filters Panel
                    Case e.KeyCode = Keys.F4
                        ' A width of zero on the expanded filter column is read as the panel being
                        ' collapsed, so the expand button is highlighted. Any other width
                        ' highlights the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        'Filter Button
                    Case e.Alt And e.KeyCode = Keys.F
                        If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted Then
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        'Clear Filter Button
                    Case e.Alt And e.KeyCode = Keys.L
                        If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                End Select

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its parameter text and user message, so the abort
                ' records all of them. Other exceptions are recorded with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally checks the configuration's abort flag rather than whether this call
                ' threw. An abort already flagged by an earlier handler is therefore also reported
                ' here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#Region "Tab - SalesOrderLine_UndoDispatchApproval"


        ''' <summary>
        ''' Prepares the grid when its tab is shown. It initialises the grid once, re-applies the
        ''' grid's state rules, then reloads data only when needed.
        ''' </summary>
        Public Sub RefreshGrids_SalesOrderLine_UndoDispatchApprovalTab(ByVal sender As System.Object, ByVal e As System.EventArgs)


            'if the grid is yet to be initialised then initialise it
            If Not _cfg.Fields.SalesOrderLine_UndoDispatchApprovalGrid.IsInitialised Then
                _cfg.Fields.SalesOrderLine_UndoDispatchApprovalGrid.Initialise()
            End If

            'refresh the state before doing logic based upon certain rules
            _cfg.BusinessLogic.RefreshState_SalesOrderLine_UndoDispatchApprovalGrid()

            ' The data is reloaded in three cases: on the first pass before the configuration is
            ' initialised, when the grid holds unsaved edits, or when the cached grid data is not
            ' valid. Otherwise the existing rows stay, which avoids a round trip on every tab
            ' switch.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderLine_UndoDispatchApprovalGrid.IsDirty OrElse Not SalesOrderLine_UndoDispatchApprovalGrid_DATA.IsValid Then

                'refresh the grid data
                _cfg.DataBinder.Refresh_SalesOrderLine_UndoDispatchApprovalGrid()

                'reset the state of the dependent control
                _cfg.Fields.SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.DependencyPermissionType = PermissionType.Permitted

            End If

        End Sub

        ''' <summary>
        ''' Applies the single-and-dispatched rule to the grid and its selection column. It uses
        ''' GetState directly, so CurrentState is left unchanged.
        ''' </summary>
        Public Sub RefreshState_SalesOrderLine_UndoDispatchApprovalGrid()

            Try

                Dim fields As Fields = _cfg.Fields

                'get the state of the form before resetting the controls so we have context
                Dim state As State = Me.GetState()

                'reset the state of the controls so that all are visible and available, this allows you to apply logic based upon 'else' statements
                fields.SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.ResetState()
                ' Both resets run before the rule so that a grid locked earlier becomes editable
                ' again once the state no longer matches.
                Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected.ControlPermissions.ResetState()

                'disable the grid and the selection column if single and dispatched
                If state.IsSingleAndDispatched Then
                    ' This sets only the grid's state value. The grid itself is applied later, for
                    ' example by the ApplyPermissionType call at the end of
                    ' SalesOrderLine_UndoDispatchApproval_RefreshControlPermissions.
                    fields.SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.StatePermissionType = PermissionType.NotPermitted
                End If

                If state.IsSingleAndDispatched Then
                    Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.NotPermitted
                End If

                ' Only the IsSelected column applies its permission here, so the tick box reflects
                ' the rule immediately.
                Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' SalesOrderLine_UndoDispatchApprovalGrid_GridChanged event - code to be run whenever a change is made to the grid
        ''' </summary>
        Public Sub SalesOrderLine_UndoDispatchApprovalGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

            'set whether the row is valid
            If row IsNot Nothing Then
                ' Stamps the row's COLUMN_ISVALID cell with the row check. Because RowIsValid
                ' rejects only a Nothing row, any real row is stamped True. This is the value
                ' later scanned by SalesOrderLine_UndoDispatchApprovalGrid_IsValid.
                row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ISVALID) = SalesOrderLine_UndoDispatchApprovalGrid_RowIsValid(row)
            End If

            'refresh the state of the form based upon the changes to the cell value
            SalesOrderLine_UndoDispatchApproval_RefreshControlPermissions(UserInteractionType.CellValueChanged, _cfg.Fields.SalesOrderLine_UndoDispatchApprovalGrid.Name)

        End Sub

        ''' <summary>
        ''' SalesOrderLine_UndoDispatchApprovalGrid_CellValueChanged event handler
        ''' </summary>
        Public Sub SalesOrderLine_UndoDispatchApprovalGrid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

            ' Keeps the hidden IsSelected column in step with edits. Editing any other column
            ' marks the row selected, and unticking IsSelected resets COLUMN_HASCHANGED. If no row
            ' is left selected, the grid is treated as clean again.
            Dim fields As Fields = _cfg.Fields

            'refresh the state of the form on changing the cell value
            SalesOrderLine_UndoDispatchApprovalGrid_GridChanged(sender, row)

            'if a column is deliberately unselected
            If column Is Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected Then

                'the row can only be validated IF the cell value has actually changed
                If row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected) = False Then
                    ' Only an explicit untick resets COLUMN_HASCHANGED. Ticking the box again
                    ' leaves that flag as it was.
                    row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_HASCHANGED) = False
                End If

            Else
                'any subsequent true value will set the reference value to true (allows a cell to be deselected but others in the row are still selected)
                row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected) = True

            End If

            ' Filters the grid data for rows whose IsSelected is True. Example: a user edits one
            ' row, which ticks it and makes the grid dirty, then unticks it. The filter now
            ' returns nothing, so the grid is marked clean and permissions are refreshed. If the
            ' DataBinder is also clean, the modal lock is released.
            If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(fields.SalesOrderLine_UndoDispatchApprovalGrid.Data, Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected.ColumnName, True)) Then

                ' Clearing the grid's dirty flag before the refresh lets the permission method see
                ' the screen as clean. It then hides Save and restores the filters and menus.
                fields.SalesOrderLine_UndoDispatchApprovalGrid.IsDirty = False
                _cfg.BusinessLogic.SalesOrderLine_UndoDispatchApproval_RefreshControlPermissions(UserInteractionType.CellValueChanged, fields.SalesOrderLine_UndoDispatchApprovalGrid.Name)

            End If

        End Sub

        ''' <summary>
        ''' SalesOrderLine_UndoDispatchApprovalGrid_ButtonClick event - code to be run when a grid button column is clicked
        ''' grid buttons are notified by the form containing the ButtonColumn and are denoted by having 'Image' values.
        ''' </summary>
        Public Sub SalesOrderLine_UndoDispatchApprovalGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            Dim fields As Fields = _cfg.Fields

            ' The button names are compared as exact upper-case strings. A name that matches
            ' neither case does nothing.
            Select Case buttonName

                Case "SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITASSETBUTTON"

                    ' The guard tests SalesOrderLineID, but the screen is opened with the row's
                    ' AssetID cast to a nullable Integer.
                    If row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderLineID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration),
                                                      New GALROREN.Main.Screens.Asset.Details.SpawnParameters With
                                                      {.AssetID = DirectCast(row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.AssetID), Integer?)})
                    End If

                Case "SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITSALESORDERBUTTON"

                    If row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderLineID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration),
                                                      New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With
                                                      {.SalesOrderID = DirectCast(row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderID), Integer?)})
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' code to be run on clicking a cell - will be ignored if the column is read-only
        ''' </summary>
        Friend Sub SalesOrderLine_UndoDispatchApprovalGrid_RowClick(sender As System.Object, column As GridColumn, row As GridRow)

            Dim fields As Fields = _cfg.Fields

            ' Reacts only to clicks on the error-button column of a row whose COLUMN_ERRORFLAG is
            ' set. Clicks on other cells pass through with no effect.
            If column.Equals(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORFLAG) Then
                ' An empty error text falls back to a fixed message, so a flagged row still tells
                ' the user something.
                If row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(row.Value(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORTEXT))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End Sub

        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields

            ' Clearing the cached grid data first makes the refresh fetch rows with the current
            ' filters instead of reusing the previous result.
            SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

            'gets all the sales orders with filters to put in the grid
            _cfg.IsFilterButtonClicked = True

            ' The flag is set before Refresh so the refresh can tell that the user explicitly
            ' asked for a filtered search.
            _cfg.Refresh()

        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields

            ' Drops the cached rows so that the refresh after clearing does not show results from
            ' the old filters.
            SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

            ' A new SpawnParameters replaces the parameters the screen was opened with, so values
            ' passed in at spawn time do not re-apply the old filters on refresh.
            _cfg.SpawnParameters = New SpawnParameters

            fields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            fields.AssetTypeIDFilterComboBox.SelectedValue = Nothing
            fields.AssetModelIDFilterComboBox.SelectedValue = Nothing
            fields.LocationIDFilterComboBox.SelectedValue = Nothing
            fields.HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
            fields.StockLocationNameFilterTextBox.Value = Nothing
            fields.SalesOrderID = Nothing
            fields.SalesOrderIDFilterSelector.Value = Nothing
            fields.DispatchApprovedByUIDFilterComboBox.SelectedValue = Nothing
            fields.DispatchApprovedDateFilterDatePicker.Value = Nothing
            fields.ManufacturerIDFilterComboBox.SelectedValue = Nothing
            fields.CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
            fields.RepatAssetDecisionIDFilterComboBox.SelectedValue = Nothing
            fields.AssetSerialNoFilterTextBox.Value = Nothing
            ' The two storage check boxes are unticked directly rather than set to Nothing,
            ' leaving neither storage filter active.
            fields.IsInStorageFilterCheckBox.IsChecked = False
            fields.IsNotInStorageFilterCheckBox.IsChecked = False

            ' Reset to False, the opposite of FilterButton_Click, so the refresh after clearing is
            ' not treated as a requested search.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End Sub

#End Region

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' After collapsing the panel, focus moves into the content area so keyboard users are
            ' not left on a hidden filter. Controls(0) assumes the content panel holds at least
            ' one control; an empty collection throws.
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            Dim contentPanel As Panel = CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel)
            _cfg.SelectNextControl(contentPanel.Controls(0), True)

        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Opens the filter panel and puts focus on its first filter, the counterpart of
            ' CollapseFilterButton_Click.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

        Public Sub SalesOrderIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim fields As Fields = _cfg.Fields

            ' The sales order picker is scoped to the consignment client currently chosen in the
            ' filter, and it starts with no sales order preselected.
            Dim subform_result As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder.Selector.Configuration),
                                                                         New GALROREN.Main.Screens.SalesOrder.Selector.SpawnParameters With
                                                                       {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                        .SalesOrderID = Nothing})

            ' On a confirmed pick, both the hidden SalesOrderID field and the selector's display
            ' text are updated. A cancelled pick leaves the previous selection untouched.
            If subform_result.Result <> DialogResult.Cancel Then
                fields.SalesOrderID = DirectCast(subform_result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderID
                fields.SalesOrderIDFilterSelector.Value = DirectCast(subform_result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderFullName
            End If
        End Sub


        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Filter handlers share one sequence. They show the Filter button only while the
                ' DataBinder reports valid filters, then clear the cached grid rows. Once the
                ' screen is initialised they reset the search flag and hide the results, and
                ' finally they re-run RefreshState.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Any client change discards the chosen sales order, because that order was picked
                ' within the previous client's scope.
                fields.SalesOrderID = Nothing
                fields.SalesOrderIDFilterSelector.Value = Nothing

                ' The sales order picker button is only available once a client is chosen, since
                ' the picker needs that client as its scope.
                If fields.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
                    fields.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Permitted
                Else
                    fields.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                End If

                ' Invalidating the cache here means results drawn with the old client are never
                ' reused by a later refresh.
                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                ' Before initialisation these handlers can fire while the screen is still being
                ' populated. The content panel is hidden only once the screen is live, so stale
                ' results never stay visible against changed filters.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' RefreshState re-derives the state from the new filter values. For example, it
                ' disables the consignment client filter while the state's
                ' IsNotMixedRepatStockCage flag is set.
                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Asset model depends on asset type. Changing the type clears the model, and the
                ' model list is reloaded for the newly chosen type.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Clearing the model first prevents a model from the previous type staying
                ' selected under the new type.
                fields.AssetModelIDFilterComboBox.SelectedValue = Nothing

                If fields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

                    'Populate the related AssetModelID field
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, fields.AssetTypeIDFilterComboBox.SelectedValue)
                    ' A failed lookup is raised as a ScreenDataException. The Catch below turns it
                    ' into an abort-and-close with the error details.
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                    End If

                    ' The IsSuppressEvents flag is raised only while the model combo is
                    ' re-initialised and lowered straight after.
                    WFSV.IsSuppressEvents = True
                    fields.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data,
                                                           AssetModel_SimpleList.Fields.ASSETMODELID,
                                                           AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    WFSV.IsSuppressEvents = False

                    ' With a type chosen and its models loaded, the model combo becomes usable.
                    ' The Else branch empties it and marks it NotPermitted.
                    fields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Permitted

                Else

                    ' With no type selected there is no list to offer, so the combo is emptied and
                    ' its dependency permission blocks it.
                    fields.AssetModelIDFilterComboBox.Clear()
                    fields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NotPermitted

                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Both location-name text boxes are cleared whether or not a location is now
                ' selected, so a name typed for the previous location never carries over.
                If Not fields.LocationIDFilterComboBox.SelectedValue.HasValue Then
                    fields.HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                End If

                If fields.LocationIDFilterComboBox.SelectedValue.HasValue Then
                    fields.HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                End If

                If Not fields.LocationIDFilterComboBox.SelectedValue.HasValue Then
                    fields.StockLocationNameFilterTextBox.Value = Nothing
                End If

                If fields.LocationIDFilterComboBox.SelectedValue.HasValue Then
                    fields.StockLocationNameFilterTextBox.Value = Nothing
                End If

                ' The chosen location is also pushed to FilterAutoPopulateHelper. A cleared combo
                ' passes its empty value through.
                FilterAutoPopulateHelper.LocationID = fields.LocationIDFilterComboBox.SelectedValue

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub HandlingUnitStockLocationNameFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Typing in the handling-unit location name follows the shared filter sequence.
                ' RefreshState disables this text box while the state's HasNoLocationIDFilter flag
                ' is set.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub StockLocationNameFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Same sequence as the handling-unit text box. This box is also disabled by
                ' RefreshState while no location filter is chosen.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        Public Sub SalesOrderIDFilterSelector_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Raised when the selector's text changes, including after a pick in
                ' SalesOrderIDFilterSelector_Button_Click or a reset in the client handler. Each
                ' of those paths therefore also invalidates the cached rows.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        Public Sub DispatchApprovedByUIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' The approved-by user filter has no dependent controls, so only the shared filter
                ' sequence runs.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub DispatchApprovedDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Fires on every value change, while range checking is left to the Leave handler
                ' below. A date briefly outside the bounds can still reach Filters_IsValid here.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Manufacturer filter, shared filter sequence only.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Critical failure category filter, shared filter sequence only.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub RepatAssetDecisionIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Repat asset decision filter, shared filter sequence only.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                ' Asset serial number text filter, shared filter sequence only.
                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub IsInStorageFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' The two storage check boxes exclude each other. Ticking this one unticks the
                ' other, while unticking it leaves the other as it was, so both can be off but not
                ' both on.
                If fields.IsInStorageFilterCheckBox.IsChecked = True Then
                    fields.IsNotInStorageFilterCheckBox.IsChecked = False
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If


                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub IsNotInStorageFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try

                Dim fields As Fields = _cfg.Fields

                If (_cfg.DataBinder.Filters_IsValid) Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Mirror of the in-storage handler: ticking this box unticks the in-storage box.
                If fields.IsNotInStorageFilterCheckBox.IsChecked = True Then
                    fields.IsInStorageFilterCheckBox.IsChecked = False
                End If

                SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub DispatchApprovedDateFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields

            ' Range checks run when focus leaves the picker. A value before MinValue is reported
            ' with the bound formatted as dd/MM/yyyy and then cleared.
            If fields.DispatchApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso fields.DispatchApprovedDateFilterDatePicker.Value < fields.DispatchApprovedDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Dispatch Approved Date' cannot be before {fields.DispatchApprovedDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                fields.DispatchApprovedDateFilterDatePicker.Value = Nothing
            End If

            ' Runs after the lower-bound check. A value already cleared by that check is Nothing
            ' here and skips this test.
            If fields.DispatchApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso fields.DispatchApprovedDateFilterDatePicker.Value > fields.DispatchApprovedDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Dispatch Approved Date' cannot be after {fields.DispatchApprovedDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                fields.DispatchApprovedDateFilterDatePicker.Value = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Decides which controls stay usable while the screen holds unsaved edits. The screen
        ''' counts as dirty if either the DataBinder or the grid is dirty. When that differs from
        ''' the last applied modal state, menus, other windows, filters and action buttons are
        ''' locked or restored together. Save and Cancel are re-evaluated on every call.
        ''' </summary>
        Public Sub SalesOrderLine_UndoDispatchApproval_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            Dim fields As Fields = _cfg.Fields

            ' The grid check below can raise isDirty but never lower it, so either source alone is
            ' enough to enter modal mode.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.SalesOrderLine_UndoDispatchApprovalGrid.IsDirty Then
                isDirty = True
            End If

            ' isValid starts True and only the grid check can clear it. With a hidden grid or no
            ' data, IsValid returns True and Save depends on dirtiness alone.
            Dim isValid As Boolean = True

            If Not SalesOrderLine_UndoDispatchApprovalGrid_IsValid() Then
                isValid = False
            End If

            Dim originalPermissionType As PermissionType
            Dim clearPermissionType As PermissionType

            'set the modal state explicitly by keeping this event driven method out of the MainForm object
            If isDirty <> _isModal Then

                ' The new state is recorded before the controls change, so the next call with the
                ' same dirtiness skips this whole block.
                _isModal = isDirty

                App.MainForm.IsModal = isDirty

                ' Dirty gives NotPermitted for inputs and Hidden for buttons, so filters appear
                ' disabled while filter and navigation buttons disappear. Clean gives Permitted
                ' for both.
                If isDirty Then
                    originalPermissionType = PermissionType.NotPermitted
                    clearPermissionType = PermissionType.Hidden
                Else
                    originalPermissionType = PermissionType.Permitted
                    clearPermissionType = PermissionType.Permitted
                End If

                'set the permission type on the forms main menu etc (situations where we don't have hard references to the objects
                App.MainForm.SetNonActiveWindows(originalPermissionType)

                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = originalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = originalPermissionType

                'Screen Permissions
                fields.ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.StockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.SalesOrderIDFilterSelector.ControlPermissions.ModalPermissionType = originalPermissionType
                ' The picker button uses the button value rather than the input value, so while
                ' dirty it is hidden, not merely disabled.
                fields.SalesOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = clearPermissionType
                fields.DispatchApprovedByUIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.DispatchApprovedDateFilterDatePicker.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.RepatAssetDecisionIDFilterComboBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.AssetSerialNoFilterTextBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.IsInStorageFilterCheckBox.ControlPermissions.ModalPermissionType = originalPermissionType
                fields.IsNotInStorageFilterCheckBox.ControlPermissions.ModalPermissionType = originalPermissionType
                ' Screen Button Permissions
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = clearPermissionType
                fields.FilterPanelClearButton.ControlPermissions.ModalPermissionType = clearPermissionType
                fields.EditDispatchOrderButton.ControlPermissions.ModalPermissionType = clearPermissionType
                fields.EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.ModalPermissionType = clearPermissionType
                fields.EditUndoDispatchApprovalImportButton.ControlPermissions.ModalPermissionType = clearPermissionType

                ' A cell edit leaves the grid's modal permission untouched so the user can keep
                ' editing. Refresh and Cancel interactions set it. Other interaction types change
                ' nothing here.
                If userInteractionType <> UserInteractionType.CellValueChanged Then
                    Select Case userInteractionType
                        Case UserInteractionType.Refresh
                            fields.SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.ModalPermissionType = originalPermissionType
                        Case UserInteractionType.CancelButtonClick
                            fields.SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.ModalPermissionType = originalPermissionType
                    End Select
                End If

                ' The undo-all button is hidden while edits are pending, so the bulk action cannot
                ' run on top of unsaved grid changes.
                fields.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ControlPermissions.ModalPermissionType = clearPermissionType

                ' Grid button column
                Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = originalPermissionType


            End If

            ' Save is offered only when there is something to save and the grid passes validation.
            ' Example: a dirty grid whose current row comes back as Nothing fails RowIsValid, so
            ' Save stays hidden.
            If isDirty AndAlso isValid Then
                fields.SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
            Else
                fields.SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            'Cancel Button Permissions
            If isDirty OrElse fields.DispatchOrderID Is Nothing Then
                ' Cancel stays visible with no pending edits when no dispatch order is bound,
                ' because in that case CancelButton_Click closes the screen.
                fields.SalesOrderLine_UndoDispatchApprovalCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
            Else
                fields.SalesOrderLine_UndoDispatchApprovalCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            'apply the dependencies against the controls
            fields.SalesOrderLine_UndoDispatchApprovalGrid.ApplyPermissionType()


        End Sub


        ''' <summary>
        ''' SalesOrderLine_UndoDispatchApprovalGrid_IsValid function - gets whether the grid contains valid data on a multi-row cellevent.
        ''' </summary>
        Public Function SalesOrderLine_UndoDispatchApprovalGrid_IsValid() As Boolean

            ' Answers whether the grid can be saved. A hidden grid or a grid without data passes
            ' outright. Otherwise the stored COLUMN_ISVALID flags are scanned, and for a dirty
            ' grid the current row is checked as well.
            Dim fields As Fields = _cfg.Fields

            Dim result As Boolean

            ' A hidden grid is treated as valid so that a grid the user cannot see never blocks
            ' Save.
            If fields.SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse fields.SalesOrderLine_UndoDispatchApprovalGrid.Data Is Nothing Then
                result = True
            Else
                ' Reads the nullable COLUMN_ISVALID value that GridChanged writes, looking for any
                ' row not marked valid.
                Dim existing_invalid_rows As Boolean = fields.SalesOrderLine_UndoDispatchApprovalGrid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ISVALID.ColumnName))

                'if there are no missing (new) or invalid rows then check the changed row (which may not be a new row)
                If Not existing_invalid_rows AndAlso fields.SalesOrderLine_UndoDispatchApprovalGrid.IsDirty Then
                    'determine whether the grid row with the data in is valid
                    result = SalesOrderLine_UndoDispatchApprovalGrid_RowIsValid(fields.SalesOrderLine_UndoDispatchApprovalGrid.CurrentRow(True))
                Else
                    ' Reached when an invalid row exists, or when none exists and the grid is
                    ' clean. The result is True only when there are no invalid rows.
                    result = existing_invalid_rows = False
                End If

            End If

            Return result

        End Function

        ''' <summary>
        ''' SalesOrderLine_UndoDispatchApprovalGrid_RowIsValid function - determines whether a SalesOrderLine_UndoDispatchApprovalGrid row passes validation.
        ''' </summary>
        Public Function SalesOrderLine_UndoDispatchApprovalGrid_RowIsValid(ByVal row As GridRow) As Boolean

            ' The only row rule is that a row must exist. Any non-Nothing row passes.
            Dim fields As Fields = _cfg.Fields

            ' A Nothing row fails, which is how a missing current row blocks Save through
            ' SalesOrderLine_UndoDispatchApprovalGrid_IsValid.
            If row Is Nothing Then Return False

            Return True

        End Function


        Protected Function GetState() As State

            Dim fields As Fields = _cfg.Fields

            ' Builds a State from nine values in constructor order. It takes whether
            ' DispatchOrderID is missing or present, and whether no location is selected. Grid
            ' data counts as empty when the cache item is Nothing or its data is empty. Then come
            ' the two import flags checked against True and the cache's IsMaxRows. The mixed-cage
            ' flag is checked against False, and IsSingle and IsComplete must both be True.
            Dim state As New State(fields.DispatchOrderID Is Nothing,
                                   fields.DispatchOrderID IsNot Nothing,
                                   Not fields.LocationIDFilterComboBox.SelectedValue.HasValue,
                                   SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem.Data),
                                   GeneralHelpers.ExactMatch(fields.HasNoUndoDispatchApprovalImport, True),
                                   GeneralHelpers.ExactMatch(fields.HasUndoDispatchApprovalImport, True),
                                   If(SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem?.IsMaxRows, False),
                                   GeneralHelpers.ExactMatch(fields.IsMixedRepatStockCage, False),
                                   (GeneralHelpers.ExactMatch(fields.IsSingle, True) AndAlso GeneralHelpers.ExactMatch(fields.IsComplete, True)))

            Return state

        End Function

        ''' <summary>
        ''' Recomputes and stores the screen State, then applies the state rules to filters,
        ''' navigation buttons, the undo-all button, the tab and its save button. It resets each
        ''' affected control, applies the rules that restrict it, then applies the result, so a rule
        ''' that stops matching releases its control on the next call.
        ''' </summary>
        Public Sub RefreshState()

            Try

                Dim fields As Fields = _cfg.Fields

                'get the state of the form before resetting the controls so we have context
                _currentState = Me.GetState()

                'clear any logic applied to the dependent Tabs before checking the state
                fields.SalesOrderLine_UndoDispatchApprovalTab.ControlPermissions.ResetState()

                ' The tab-scoped resets and applies for the save button are guarded by the
                ' selected tab, so the save button is only touched while its tab is showing.
                If fields.Tabs.SelectedTab = fields.SalesOrderLine_UndoDispatchApprovalTab.Name Then
                    fields.SalesOrderLine_UndoDispatchApprovalTab.ControlPermissions.ResetState()
                End If

                'reset the state of the Tab save buttons
                If fields.Tabs.SelectedTab = fields.SalesOrderLine_UndoDispatchApprovalTab.Name Then
                    fields.SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.ResetState()
                End If

                'reset the state of the controls so that all are visible and available, this allows you to apply logic based upon 'else' statements
                fields.ConsignmentClientIDFilterComboBox.ControlPermissions.ResetState()
                fields.HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ResetState()
                fields.StockLocationNameFilterTextBox.ControlPermissions.ResetState()
                fields.EditDispatchOrderButton.ControlPermissions.ResetState()
                fields.EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.ResetState()
                fields.EditUndoDispatchApprovalImportButton.ControlPermissions.ResetState()
                fields.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ControlPermissions.ResetState()


                'apply logic based upon rules

                'Disable ConsignmentClient Filter if not Mixed
                If _currentState.IsNotMixedRepatStockCage Then
                    ' Only the state part of each permission is set in this method. The modal and
                    ' dependency parts set by other handlers are left as they are.
                    fields.ConsignmentClientIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.NotPermitted
                End If

                If _currentState.HasNoLocationIDFilter Then
                    fields.HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.NotPermitted
                End If

                If _currentState.HasNoLocationIDFilter Then
                    fields.StockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.NotPermitted
                End If

                'When single and dispatched disable the tab
                If _currentState.IsSingleAndDispatched Then
                    fields.SalesOrderLine_UndoDispatchApprovalTab.ControlPermissions.StatePermissionType = PermissionType.NotPermitted

                    'Retrieve save button control
                    If fields.Tabs.SelectedTab = fields.SalesOrderLine_UndoDispatchApprovalTab.Name Then
                        fields.SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotPermitted
                    End If
                End If

                'Retrieve edit button control
                If _currentState.Add Then
                    ' When the state's Add flag is set, there is no dispatch order to edit, so the
                    ' edit button is hidden rather than disabled.
                    fields.EditDispatchOrderButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                'Retrieve edit button control
                If _currentState.HasUndoDispatchApprovalImport Then
                    fields.EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                'Retrieve edit button control
                If _currentState.HasNoUndoDispatchApprovalImport Then
                    fields.EditUndoDispatchApprovalImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                ' Hidden when the grid has no rows to act on. The cache counts as empty when it is
                ' Nothing, as GetState folds that case in.
                If _currentState.HasNoSalesOrderLine_UndoDispatchApprovalGridData Then
                    fields.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                ' Also hidden when the cache reports IsMaxRows, even if rows are present. A
                ' Nothing cache gives False here, because GetState coalesces the null-conditional
                ' result to False.
                If _currentState.IsMaxRows Then
                    fields.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                'then apply the dependencies against the controls
                fields.ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                fields.HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                fields.StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                fields.EditDispatchOrderButton.ControlPermissions.ApplyPermissionType()
                fields.EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()
                fields.EditUndoDispatchApprovalImportButton.ControlPermissions.ApplyPermissionType()
                fields.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ControlPermissions.ApplyPermissionType()

                'Apply permission changes to the dependent Tabs
                fields.SalesOrderLine_UndoDispatchApprovalTab.ControlPermissions.ApplyPermissionType()

                If fields.Tabs.SelectedTab = fields.SalesOrderLine_UndoDispatchApprovalTab.Name Then
                    fields.SalesOrderLine_UndoDispatchApprovalTab.ControlPermissions.ApplyPermissionType()
                End If

                'Apply permission changes to save button
                If fields.Tabs.SelectedTab = fields.SalesOrderLine_UndoDispatchApprovalTab.Name Then
                    fields.SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.ApplyPermissionType()
                End If

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Saves the grid through a fixed chain. The custom pre-save hook can veto, the DataBinder
        ''' saves the grid, the custom post-save hook runs, then the screen refreshes. The whole
        ''' chain runs only while the save button is Permitted, which also guards the Alt+S
        ''' shortcut.
        ''' </summary>
        Public Sub SalesOrderLine_UndoDispatchApprovalSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            ' preCheck and gridClean both start True. Only gridClean is changed in this method,
            ' taking the DataBinder save result. preCheck is passed to the post-save hook.
            Dim preCheck As Boolean = True
            Dim gridClean As Boolean = True

            Dim fields As Fields = _cfg.Fields

            ' Rechecking the permission here covers callers that bypass the button, such as the
            ' keyboard shortcut, which passes Nothing arguments.
            If fields.SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Permitted Then

                'pre-save event handler - executed
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLine_UndoDispatchApproval_PreSave(sender, e)
                    ' An unsuccessful pre-save result stops the save before anything is written.
                    ' Its message, if any, is shown first. A thrown exception is logged and also
                    ' stops the save.
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                'save grid SalesOrderLine_UNDODISPATCHAPPROVALGRID
                If preCheck Then

                    If gridClean Then
                        ' The DataBinder returns whether the grid saved without problems. A False
                        ' result later limits the refresh to the grid so that the error rows stay
                        ' visible.
                        gridClean = _cfg.DataBinder.SalesOrderLine_UndoDispatchApprovalGrid_Save
                    End If

                    If fields.SalesOrderLine_UndoDispatchApprovalGrid.HasError Then
                        ' Builds the user message from ErrorCount. Example: three rows failing
                        ' gives "3 record(s) could not be saved. Please click the red error
                        ' icon(s)…". The message is shown only after the grid refresh below.
                        fields.SalesOrderLine_UndoDispatchApprovalGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", fields.SalesOrderLine_UndoDispatchApprovalGrid.ErrorCount)
                    Else
                        fields.SalesOrderLine_UndoDispatchApprovalGrid.SaveErrorMessage = Nothing
                    End If

                End If

                'post-save event handler - executed
                Try
                    ' The post-save hook runs whether or not the grid saved cleanly, and it
                    ' receives preCheck. An exception here is logged and skips the refresh below.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLine_UndoDispatchApproval_PostSave(sender, e, preCheck)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                ' A clean save refreshes the whole screen. A save with failures reloads just the
                ' grid and then shows the stored error message if the grid still reports errors.
                If preCheck And gridClean Then
                    _cfg.Refresh()
                ElseIf preCheck Then
                    ' Only the grid is reloaded, so the filters and the rest of the screen keep
                    ' their current values while the user deals with failed rows.
                    _cfg.DataBinder.Refresh_SalesOrderLine_UndoDispatchApprovalGrid()
                    If fields.SalesOrderLine_UndoDispatchApprovalGrid.HasError Then MessageBoxHelper.ShowOK(fields.SalesOrderLine_UndoDispatchApprovalGrid.SaveErrorMessage)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Cancel changes on the SalesOrderLine_UndoDispatchApproval tab
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim fields As Fields = _cfg.Fields

            ' Cancel has two meanings. With no dispatch order bound it closes the screen.
            ' Otherwise it discards grid edits by resetting the grid's counts and refreshing.
            If fields.DispatchOrderID Is Nothing Then

                ' The DataBinder's dirty flag is cleared before the permission refresh so that the
                ' CancelButtonClick pass sees a clean screen and restores menus and other windows
                ' before closing.
                _cfg.DataBinder.IsDirty = False

                'explicitly restore the state of the form (if did not set the isModal flag in the DataBinder
                SalesOrderLine_UndoDispatchApproval_RefreshControlPermissions(UserInteractionType.CancelButtonClick)

                'close the Form
                MainForm.CloseScreen(_cfg)

            Else

                ' Resetting the grid's counts before the refresh means error counts from a failed
                ' save do not outlive the cancelled edits.
                fields.SalesOrderLine_UndoDispatchApprovalGrid.ResetCounts()

                'refresh the tabs
                _cfg.Refresh()

            End If

        End Sub


        Friend Sub SalesOrderLine_UndoDispatchApprovalGrid_Leave(sender As System.Object, e As System.EventArgs)

            ' When focus leaves an invalid grid, a half-entered new row under the cursor is
            ' removed instead of being left behind. Existing rows are never deleted here.
            Dim fields As Fields = _cfg.Fields

            If Not SalesOrderLine_UndoDispatchApprovalGrid_IsValid() Then
                If fields.SalesOrderLine_UndoDispatchApprovalGrid.CurrentRow(False) IsNot Nothing Then
                    ' Only a row flagged as new is deleted. An invalid existing row stays so the
                    ' user can still correct or cancel it.
                    If fields.SalesOrderLine_UndoDispatchApprovalGrid.CurrentRow(False).IsNewRow Then
                        fields.SalesOrderLine_UndoDispatchApprovalGrid.DeleteCurrentRow()
                    End If
                End If
            End If

        End Sub

#End Region

    End Class

End Namespace
