Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base

Imports RalnoRo.WinForms.Interfaces

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Abstracts
Imports GALROREN.Common.Enums

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Imports RalnoRo.Reporting.Helpers


Namespace DispatchOrder.List


    ''' <summary>
    ''' Handlers for the dispatch order list screen's filters, grid buttons and keys. It keeps state
    ''' between events: the cached UI state, and the filter values saved while the Dispatch Order No
    ''' super filter is active.
    ''' </summary>
    Public Class BusinessLogic

#Region " Declarations "

        ''' <summary>
        ''' Every handler reaches the fields, data binder and abort flags through this
        ''' configuration, so it must be set before any handler runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary> The current state of the UI </summary>
        ''' <remarks>One of many possible states in which to determine what if any actions can be performed on the UI by the business logic</remarks>
        Private _currentState As State


        ''' <summary> Provides quick access to the UI's <see cref="State" /> object without requiring full re-computation of the state </summary>
        ''' <remarks>This UI passes the cached CurrentState value to child forms which need it thus saving the child forms from having to recompute the state de-novo</remarks>
        Friend ReadOnly Property CurrentState As State
            Get
                ' Holds the result of the last RefreshState call and is Nothing until RefreshState
                ' has run once.
                Return Me._currentState
            End Get
        End Property


        ''' <summary>
        ''' When a Dispatch Order No (the super filter) is entered, the current values of the other filters
        ''' are stored in the lock variables below, the other filters are cleared and locked. <br />
        ''' When the Dispatch Order No becomes empty the stored values are restored and the filters are released.
        ''' </summary>
        Private _isDispatchOrderNoSuperFilterActive As Boolean
        ''' <summary>
        ''' Nullable so that an empty selection is saved as Nothing and restored as no selection,
        ''' not as a zero ID.
        ''' </summary>
        Private _FilterDispatchOrderStatusIDLockValue As Integer?
        Private _DispatchOrderPriorityIDLockValue As Integer?
        Private _DispatchOrderTypeIDLockValue As Integer?
        ''' <summary>
        ''' Check box states are saved as plain Booleans, so a box saved as unset comes back
        ''' unchecked.
        ''' </summary>
        Private _IsSpecifiedSerialNoLockValue As Boolean
        Private _IsNotSpecifiedSerialNoLockValue As Boolean
        Private _ConsignmentClientIDLockValue As Integer?
        Private _OwnerClientIDLockValue As Integer?
        Private _DispatchToClientIDLockValue As Integer?
        Private _ClientPORefLockValue As String
        Private _IsRepatriationLockValue As Boolean
        Private _HasNonZeroTransportCostDispatchLoadOrderLockValue As Boolean
        Private _OrderDateFromLockValue As Date?
        Private _OrderDateToLockValue As Date?

#End Region


#Region " Constructor "

        Public Sub New(ByVal config As Configuration)

            Me._cfg = config

        End Sub

#End Region

        Public Sub ADDDISPATCHORDERBUTTON_Click(sender As System.Object, e As EventArgs)

            With Me._cfg.Fields

                ' The new order is pre-filled with the client and repatriation filters currently
                ' shown, so it starts in the same context as the list.
                App.MainForm.OpenScreen(GetType(Screens.DispatchOrder.Details.Configuration),
                        New Screens.DispatchOrder.Details.SpawnParameters With {.ConsignmentClientID = Me._cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                                .DispatchToClientID = Me._cfg.Fields.DispatchToClientIDFilterComboBox.SelectedValue,
                                                                                .IsRepatriation = Me._cfg.Fields.IsRepatriationFilterCheckBox.IsChecked,
                                                                                .OwnerClientID = Me._cfg.Fields.OwnerClientIDFilterComboBox.SelectedValue},
                        False)

            End With

        End Sub


        Public Sub ExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With Me._cfg.Fields

                Try

                    ' The report is built from the live filter controls, not from the grid's
                    ' cached rows. Every filter change clears Grid_DATA.CacheItem and calls
                    ' RefreshState, which disables this button while there is no grid data. Export
                    ' is therefore reachable only after the filters shown have been applied.
                    Dim report As New GALROREN.Common.Reports.DispatchOrder.Excel.Report(.FilterDispatchOrderStatusIDFilterComboBox.SelectedValue, .DispatchOrderNoFilterTextBox.Value, .DispatchOrderPriorityIDFilterComboBox.SelectedValue, .DispatchOrderTypeIDFilterComboBox.SelectedValue, .IsSpecifiedSerialNoFilterCheckBox.IsChecked.Value, .IsNotSpecifiedSerialNoFilterCheckBox.IsChecked.Value, .ConsignmentClientIDFilterComboBox.SelectedValue, .OwnerClientIDFilterComboBox.SelectedValue, .DispatchToClientIDFilterComboBox.SelectedValue, CStr(.ClientPORefFilterTextBox.Value), .IsRepatriationFilterCheckBox.IsChecked.Value, .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked.Value, .OrderDateFromFilterDatePicker.Value, .OrderDateToFilterDatePicker.Value)
                    Dim reportHelper As New ReportHelper(report)

                    ' A False result is shown to the user through the helper's ErrorMessage;
                    ' exceptions are handled below.
                    If Not reportHelper.OpenAsExcel Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                    End If
                Catch ex1 As Common.Structures.CacheItemException
                    ' Cache errors carry a message meant for the user, so they are both logged and
                    ' shown.
                    MainForm.LogCustomMethodException(ex1)
                    MessageBoxHelper.ShowOK(ex1.UserErrorMessage)
                Catch ex2 As Exception
                    ' Any other failure is logged. The user sees its message and the screen
                    ' stays open.
                    MainForm.LogCustomMethodException(ex2)
                    MessageBoxHelper.ShowOK(ex2.Message)
                End Try

            End With

        End Sub

#Region "   Keys Handlers   "

        '''' <summary> Handles the <see cref="Form.KeyDown" /> event of the form on which the <see cref="RalnoRo.WinForms.Base.Configuration" /> appears </summary>
        '''' <param name="e">     A <see cref="KeyEventArgs" /> that contains the event data </param>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                ' In VB "=" binds tighter than "And", so "e.Alt And e.KeyCode = Keys.C" means Alt
                ' is held and the key is C. The F11 and Alt+C branches are empty, so those keys do
                ' nothing here.
                With Me._cfg

                    ' F11 = no action on this screen
                    If e.KeyCode = Keys.F11 Then

                        ' Alt+C = Close (handled in IWinScreen.KeyDown event override)
                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        ' F4 = highlight the filter panel expand button when the filter panel is collapsed,
                        '      otherwise highlight the collapse button
                    ElseIf e.KeyCode = Keys.F4 Then

                        ' A filter panel column width of 0 means the panel is collapsed, so the
                        ' button that would open it is highlighted.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            Me._cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            Me._cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        ' Alt+F = Filter results
                    ElseIf e.Alt And e.KeyCode = Keys.F Then

                        ' The shortcut follows the button's permission, so Alt+F cannot filter
                        ' while the Filter button is disabled.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            ' Selecting the button first moves focus off the current filter, which
                            ' raises that filter's Leave handler. The range checks on Dispatch
                            ' Order No and the order dates therefore run before the filter is
                            ' applied.
                            .Fields.FilterPanelFilterButton.Select()
                            ' Called directly with Nothing arguments; FilterButton_Click does not
                            ' use sender or e.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        ' Alt+L = reset filters
                    ElseIf e.Alt And e.KeyCode = Keys.L Then

                        ' Same permission gate as Alt+F, applied to the Clear button. Moving focus
                        ' also runs the current filter's Leave check before the filters are
                        ' cleared.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch cex As Common.Structures.ScreenDataException

                ' Screen data errors pass their parameter text and user message along, so the
                ' abort carries the user-facing text.
                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                ' Runs after either catch has set the abort flag, so any exception in a key
                ' handler ends with the screen closed as a critical error.
                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

#End Region

#Region "   Grids : Button Click Handlers   "

        ''' <summary> This is the main handler for user mouse activated button clicks across all grid row based buttons. </summary>
        ''' <remarks> Called by both Grid_SelectedCellValueChanged() and Grid_RowDoubleClick() but only on grid rows that have a primary grid column key </remarks>
        Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' Opens the processing screen for the row's order. Rows without a
                    ' DispatchOrderID value do nothing.
                    Case "GRID_EDITDISPATCHORDER_PROCESSINGBUTTON"

                        If row.Value(Fields.Grid_Columns.DispatchOrderID) IsNot Nothing Then

                            Dim processingToken As New Screens.DispatchOrder_Processing.Details.SpawnParameters
                            processingToken.DispatchOrderID = row.Value(Fields.Grid_Columns.DispatchOrderID)

                            App.MainForm.OpenScreen(GetType(Screens.DispatchOrder_Processing.Details.Configuration), processingToken, False)

                        End If

                    ' Same key check as above, but this opens the details screen for editing.
                    Case "GRID_EDITDISPATCHORDERBUTTON"

                        If row.Value(Fields.Grid_Columns.DispatchOrderID) IsNot Nothing Then

                            Dim itToken As New Screens.DispatchOrder.Details.SpawnParameters
                            itToken.DispatchOrderID = row.Value(Fields.Grid_Columns.DispatchOrderID)

                            App.MainForm.OpenScreen(GetType(Screens.DispatchOrder.Details.Configuration), itToken, False)

                        End If

                End Select

            End With

        End Sub

#Region "   Table Row   "

        ''' <summary> This handles grid rows that have a primary key when the mouse is double clicked on them or in one of their cells </summary>
        ''' <remarks> Opens the dispatch order details screen through the main grid Button Click handler when the edit button is available </remarks>
        Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As GridRow)

            With Me._cfg.Fields

                ' A double-click acts only when the edit button would be usable: Enabled, or
                ' DisabledProtected when it is neither a data action nor modal. Any other
                ' permission makes the double-click do nothing.
                If (Fields.Grid_Columns.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    (Fields.Grid_Columns.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.DisabledProtected AndAlso
                    Not Fields.Grid_Columns.EditDispatchOrderButton.IsDataAction AndAlso
                    Not Fields.Grid_Columns.EditDispatchOrderButton.ControlPermissions.IsModal)) Then

                    ' Routed through Grid_ButtonClick, so the row key check is kept in one place.
                    Grid_ButtonClick(sender, "GRID_EDITDISPATCHORDERBUTTON", row)

                End If

            End With

        End Sub

#End Region


#End Region

#Region "   Tab Refresh Handlers  "

        ''' <summary> When a single tab (and only that one tab)  is made visible ONLY ITS REFRESH HANDLER IS CALLED  </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As EventArgs)

            ' The default state (set at design time) for each grid data refresh handler is RefreshGridTab() EXCEPT for the Grid_Data handler.
            ' This is significant because RefreshGridTab() attempts to refresh only data specific to the Grid tab and calls GridData_Refresh but
            ' if Grid_DATA.Refresh is changed in configuration to Nothing or to handler other than RefreshGridTab() then THAT handler is called
            ' ONLY when a tab other than Grid becomes visible. For example, if the Grid_Data refresh handler is changed to RefreshAllGrids then
            ' none of the normal behaviours occur and ALL grids are refreshed regardless of which single tab becomes visible. The other safe-to-change
            ' default handlers are RefreshAllGrids and RefreshAllData.

            With Me._cfg

                ' The grid is initialised lazily, the first time its tab is shown.
                If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()

                ' Refetch unless all three hold: the screen is initialised, the grid is not dirty,
                ' and Grid_DATA is valid. If any one fails, the grid is reloaded.
                If Not (.IsInitialised AndAlso Not .Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid) Then
                    .DataBinder.Refresh_Grid()
                    ' The dependency permission is set only after a reload. When no refetch
                    ' happens, it stays as it was.
                    .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If

            End With

        End Sub

#End Region

#Region "   Filter Panel Buttons ( FilterPanel* )"

        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With Me._cfg.Fields


                Dim errorList As New List(Of String)

                ' Both bounds are nullable. An empty picker leaves that side of the range open.
                Dim filterOrderDateFrom As Nullable(Of DateTime) = .OrderDateFromFilterDatePicker.Value
                Dim filterOrderDateTo As Nullable(Of DateTime) = .OrderDateToFilterDatePicker.Value
                ' Comparing two nullable dates yields Nothing when either is empty, and If treats
                ' that as False, so a one-sided range passes. Only From later than To is rejected;
                ' equal dates are allowed.
                If filterOrderDateFrom > filterOrderDateTo Then
                    errorList.Add("'Order Date From' cannot be after 'Order Date To'")
                End If

                ' All messages are shown together, one per line. Nothing is refreshed or cleared
                ' when any check fails.
                If errorList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList))
                    Return
                End If

                ' Dropping the cache forces Refresh to fetch rows for the current filters instead
                ' of reusing the previous result.
                Grid_DATA.CacheItem = Nothing

                ' When this flag is set to true, it stops the Grid_DataBound() handler from running and clearing the grid's selection
                Me._cfg.IsFilterButtonClicked = True

                ' Must follow the flag assignment, because the data bind triggered here reads
                ' IsFilterButtonClicked.
                Me._cfg.Refresh()

            End With

        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With Me._cfg.Fields

                ' Same cache drop as the Filter button, so the cleared filters never show the old
                ' rows.
                Grid_DATA.CacheItem = Nothing

                '  Release setting data values from SpawnParameter Token object as all filters are now cleared
                Me._cfg.SpawnParameters = New SpawnParameters

                ' Must run before the Dispatch Order No box is cleared below. If that raises
                ' TextChanged, the restore branch then writes back the freshly emptied lock
                ' values, not the ones saved when the super filter was switched on.
                ResetSuperFilterValues()

                .DispatchOrderNoFilterTextBox.Value = Nothing

                .FilterDispatchOrderStatusIDFilterComboBox.SelectedValue = -1
                .DispatchOrderPriorityIDFilterComboBox.SelectedValue = Nothing
                .DispatchOrderTypeIDFilterComboBox.SelectedValue = Nothing
                .IsSpecifiedSerialNoFilterCheckBox.IsChecked = False
                .IsNotSpecifiedSerialNoFilterCheckBox.IsChecked = False
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .OwnerClientIDFilterComboBox.SelectedValue = Nothing
                .DispatchToClientIDFilterComboBox.SelectedValue = Nothing
                .ClientPORefFilterTextBox.Value = Nothing
                .IsRepatriationFilterCheckBox.IsChecked = False
                .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = False
                .OrderDateFromFilterDatePicker.Value = Nothing
                .OrderDateToFilterDatePicker.Value = Nothing

                ' When this flag is set to true, it stops the Grid_DataBound() handler from running and clearing the grid's selection.
                Me._cfg.IsFilterButtonClicked = False

                ' When cleared, refresh the UI so that the Grids and Filter panel button states are updated to disabled values
                Me._cfg.Refresh()

            End With

        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            ' Focus moves into the content panel so that it does not stay on a control in the
            ' collapsed filter panel.
            App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)

            Me._cfg.SelectNextControl(CType(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)

        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)

            ' After expanding, focus goes to the first filter so the user can type straight away.
            Me._cfg.SelectFirstFilter()

        End Sub

#End Region

#Region "   Filter Values Changed   "

        Public Sub FilterDispatchOrderStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    ' The Filter button's permission is recomputed from all filters on every
                    ' change, so an invalid combination disables it at once.
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    ' GetState builds the state from this cache. Clearing it makes RefreshState
                    ' below disable export until the filters are applied again.
                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and clearing the grid's selection.
                    If Me._cfg.IsInitialised Then
                        ' Skipped while the screen initialises, so values set during load neither
                        ' reset the flag nor hide the content panel.
                        Me._cfg.IsFilterButtonClicked = False
                        ' Results for the old filters are hidden as soon as a filter changes, so
                        ' the grid never shows rows that don't match the visible filters.
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    ' Runs last so that it sees the cleared cache.
                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        Public Sub DispatchOrderNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    ' Evaluated before the other filters are cleared or restored below. Their own
                    ' change handlers recompute it if those assignments raise them.
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    '  Unique key implementation 
                    If .DispatchOrderNoFilterTextBox.Value Is Nothing Then

                        '  Not unique key filter state 

                        ' When cleared release the super filter lock status and set super filter values back to their state
                        ' before the super filter was activated.  
                        Me._isDispatchOrderNoSuperFilterActive = False

                        ' The lock values are restored whenever the box is empty, even if the lock
                        ' was never taken. They then hold whatever ResetSuperFilterValues or the
                        ' last activation left.
                        .FilterDispatchOrderStatusIDFilterComboBox.SelectedValue = Me._FilterDispatchOrderStatusIDLockValue
                        .DispatchOrderPriorityIDFilterComboBox.SelectedValue = Me._DispatchOrderPriorityIDLockValue
                        .DispatchOrderTypeIDFilterComboBox.SelectedValue = Me._DispatchOrderTypeIDLockValue
                        .IsSpecifiedSerialNoFilterCheckBox.IsChecked = Me._IsSpecifiedSerialNoLockValue
                        .IsNotSpecifiedSerialNoFilterCheckBox.IsChecked = Me._IsNotSpecifiedSerialNoLockValue
                        .ConsignmentClientIDFilterComboBox.SelectedValue = Me._ConsignmentClientIDLockValue
                        .OwnerClientIDFilterComboBox.SelectedValue = Me._OwnerClientIDLockValue
                        .DispatchToClientIDFilterComboBox.SelectedValue = Me._DispatchToClientIDLockValue
                        .ClientPORefFilterTextBox.Value = Me._ClientPORefLockValue
                        .IsRepatriationFilterCheckBox.IsChecked = Me._IsRepatriationLockValue
                        .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = Me._HasNonZeroTransportCostDispatchLoadOrderLockValue
                        .OrderDateFromFilterDatePicker.Value = Me._OrderDateFromLockValue
                        .OrderDateToFilterDatePicker.Value = Me._OrderDateToLockValue

                        ' Unlock the filters so that the user can change the values of the filter.

                        .FilterDispatchOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .DispatchOrderPriorityIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .DispatchOrderTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsSpecifiedSerialNoFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsNotSpecifiedSerialNoFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .OwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .DispatchToClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .ClientPORefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .IsRepatriationFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .OrderDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                        .OrderDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled

                    Else

                        '  If filter state is entering a unique key value (regardless if the value updated or newly entered value)
                        '  but super filter state is not activated then activate and set a value then lock all other fields

                        If Not Me._isDispatchOrderNoSuperFilterActive Then

                            '  Set flag to active
                            Me._isDispatchOrderNoSuperFilterActive = True

                            '  Store the current filter values so they can be restored when the super filter is released
                            Me._FilterDispatchOrderStatusIDLockValue = .FilterDispatchOrderStatusIDFilterComboBox.SelectedValue
                            ' These saves run only on the change that activates the lock. Later
                            ' keystrokes leave the saved values alone, because by then the filters
                            ' have been cleared. Typing 1 and then 12 saves once, on the 1.
                            Me._DispatchOrderPriorityIDLockValue = .DispatchOrderPriorityIDFilterComboBox.SelectedValue
                            Me._DispatchOrderTypeIDLockValue = .DispatchOrderTypeIDFilterComboBox.SelectedValue
                            ' IsChecked is read through .Value, so the saved state is plain True
                            ' or False.
                            Me._IsSpecifiedSerialNoLockValue = .IsSpecifiedSerialNoFilterCheckBox.IsChecked.Value
                            Me._IsNotSpecifiedSerialNoLockValue = .IsNotSpecifiedSerialNoFilterCheckBox.IsChecked.Value
                            Me._ConsignmentClientIDLockValue = .ConsignmentClientIDFilterComboBox.SelectedValue
                            Me._OwnerClientIDLockValue = .OwnerClientIDFilterComboBox.SelectedValue
                            Me._DispatchToClientIDLockValue = .DispatchToClientIDFilterComboBox.SelectedValue
                            ' Saved as a String so that an empty box is kept as Nothing.
                            Me._ClientPORefLockValue = CType(.ClientPORefFilterTextBox.Value, String)
                            Me._IsRepatriationLockValue = .IsRepatriationFilterCheckBox.IsChecked.Value
                            Me._HasNonZeroTransportCostDispatchLoadOrderLockValue = CType(.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked, Boolean)
                            Me._OrderDateFromLockValue = .OrderDateFromFilterDatePicker.Value
                            Me._OrderDateToLockValue = .OrderDateToFilterDatePicker.Value

                            '  Clear the other filters and lock them so the user cannot modify their values
                            '  while the super filter is active

                            .FilterDispatchOrderStatusIDFilterComboBox.SelectedValue = Nothing
                            .DispatchOrderPriorityIDFilterComboBox.SelectedValue = Nothing
                            .DispatchOrderTypeIDFilterComboBox.SelectedValue = Nothing
                            .IsSpecifiedSerialNoFilterCheckBox.IsChecked = False
                            .IsNotSpecifiedSerialNoFilterCheckBox.IsChecked = False
                            .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                            .OwnerClientIDFilterComboBox.SelectedValue = Nothing
                            .DispatchToClientIDFilterComboBox.SelectedValue = Nothing
                            .ClientPORefFilterTextBox.Value = Nothing
                            .IsRepatriationFilterCheckBox.IsChecked = False
                            .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = False
                            .OrderDateFromFilterDatePicker.Value = Nothing
                            .OrderDateToFilterDatePicker.Value = Nothing

                            ' Filters are locked only after they are cleared, so the locked
                            ' controls show empty values. DisabledProtected is undone by the
                            ' release branch above or by ResetSuperFilterValues.
                            .FilterDispatchOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .DispatchOrderPriorityIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .DispatchOrderTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .IsSpecifiedSerialNoFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .IsNotSpecifiedSerialNoFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .OwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .DispatchToClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .ClientPORefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .IsRepatriationFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .OrderDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected
                            .OrderDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DisabledProtected

                        End If

                    End If

                    ' Runs for every change to the order number, including edits made while the
                    ' lock is already active.
                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and clearing the grid's selection.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub DispatchOrderPriorityIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub DispatchOrderTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub IsSpecifiedSerialNoFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If


                    ' Unchecks the IsNotSpecifiedSerialNoFilterCheckBox when this filter is checked
                    If .IsSpecifiedSerialNoFilterCheckBox.IsChecked Then
                        ' Keeps the two serial number filters mutually exclusive. If clearing the
                        ' other box raises its handler, that handler sees its own box unchecked
                        ' and writes nothing back, so the two do not loop.
                        .IsNotSpecifiedSerialNoFilterCheckBox.IsChecked = False
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub IsNotSpecifiedSerialNoFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    ' Unchecks the IsSpecifiedSerialNoFilterCheckBox when this filter is checked
                    If .IsNotSpecifiedSerialNoFilterCheckBox.IsChecked Then
                        ' Mirror of the rule in the specified serial number handler; only the
                        ' checked box clears the other.
                        .IsSpecifiedSerialNoFilterCheckBox.IsChecked = False
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub DispatchToClientIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub ClientPORefFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    ' TextChanged fires per keystroke, so validity and the cache drop are repeated
                    ' for every character typed.
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub IsRepatriationFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub OrderDateFromFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    ' Only Filters_IsValid is checked here. FilterButton_Click separately rejects
                    ' a From date later than the To date.
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub


        Public Sub OrderDateToFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledModal
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' When this flag is set to true, it stops the Grid_DataBound() handler from running and
                    ' clearing the grid's selection.  We only want to reset the grid when; a filter value
                    ' is changed.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        Public Sub DispatchOrderNoFilterTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With Me._cfg.Fields

                ' Range checks run on Leave rather than per keystroke, so partial numbers can be
                ' typed. An out-of-range value is emptied, not clamped. If emptying raises
                ' TextChanged, the super filter is released.
                If .DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchOrderNoFilterTextBox.Value < .DispatchOrderNoFilterTextBox.MinValue Then
                    ' "################0" prints the whole number with no group separators and at
                    ' least one digit: 2500000 shows as 2500000, and 0 as 0.
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Order No' cannot be less than {0:################0}", .DispatchOrderNoFilterTextBox.MinValue))
                    .DispatchOrderNoFilterTextBox.Value = Nothing
                End If

                ' The value is tested again because the check above may have emptied it.
                If .DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchOrderNoFilterTextBox.Value > .DispatchOrderNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Order No' cannot be greater than {0:################0}", .DispatchOrderNoFilterTextBox.MaxValue))
                    .DispatchOrderNoFilterTextBox.Value = Nothing
                End If

            End With

        End Sub


        Public Sub OrderDateFromFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With Me._cfg.Fields

                ' Same Leave-time range check as the order number. An out-of-range date is emptied
                ' rather than clamped.
                If .OrderDateFromFilterDatePicker.Value.HasValue AndAlso .OrderDateFromFilterDatePicker.Value < .OrderDateFromFilterDatePicker.MinValue Then
                    ' In the dd/MM/yyyy format the "/" is replaced by the current culture's date
                    ' separator; the day-month-year order is fixed.
                    MessageBoxHelper.ShowOK(String.Format("'Order Date From' cannot be before {0:dd/MM/yyyy}", .OrderDateFromFilterDatePicker.MinValue))
                    .OrderDateFromFilterDatePicker.Value = Nothing
                End If

                If .OrderDateFromFilterDatePicker.Value.HasValue AndAlso .OrderDateFromFilterDatePicker.Value > .OrderDateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order Date From' cannot be after {0:dd/MM/yyyy}", .OrderDateFromFilterDatePicker.MaxValue))
                    .OrderDateFromFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub


        Public Sub OrderDateToFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With Me._cfg.Fields

                ' Same rule as Order Date From, checked against this picker's own limits.
                If .OrderDateToFilterDatePicker.Value.HasValue AndAlso .OrderDateToFilterDatePicker.Value < .OrderDateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order Date To' cannot be before {0:dd/MM/yyyy}", .OrderDateToFilterDatePicker.MinValue))
                    .OrderDateToFilterDatePicker.Value = Nothing
                End If

                If .OrderDateToFilterDatePicker.Value.HasValue AndAlso .OrderDateToFilterDatePicker.Value > .OrderDateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order Date To' cannot be after {0:dd/MM/yyyy}", .OrderDateToFilterDatePicker.MaxValue))
                    .OrderDateToFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

#End Region

#Region "  Active Status Property "

        ''' <summary>
        ''' Releases the lock without restoring anything: the saved values are dropped and every
        ''' filter is unlocked, while the controls keep their current values. Called by
        ''' ClearFilterButton_Click before it empties the filters.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()

            With Me._cfg.Fields

                Me._isDispatchOrderNoSuperFilterActive = False

                Me._FilterDispatchOrderStatusIDLockValue = Nothing
                Me._DispatchOrderPriorityIDLockValue = Nothing
                Me._DispatchOrderTypeIDLockValue = Nothing
                ' Assigning Nothing to a Boolean gives False, so all the saved check box states
                ' become unchecked.
                Me._IsSpecifiedSerialNoLockValue = Nothing
                Me._IsNotSpecifiedSerialNoLockValue = Nothing
                Me._ConsignmentClientIDLockValue = Nothing
                Me._OwnerClientIDLockValue = Nothing
                Me._DispatchToClientIDLockValue = Nothing
                Me._ClientPORefLockValue = Nothing
                Me._IsRepatriationLockValue = Nothing
                Me._HasNonZeroTransportCostDispatchLoadOrderLockValue = Nothing
                Me._OrderDateFromLockValue = Nothing
                Me._OrderDateToLockValue = Nothing

                ' Unlock the filters so that the user can change the values of the filter.
                .FilterDispatchOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .DispatchOrderPriorityIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .DispatchOrderTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsSpecifiedSerialNoFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsNotSpecifiedSerialNoFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .OwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .DispatchToClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .ClientPORefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .IsRepatriationFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .OrderDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
                .OrderDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled

            End With

        End Sub

#End Region

#Region "   State Handlers"

        ''' <summary> Retrieves the state of the UI each time one of the state transition functions is called </summary>
        ''' <remarks>Each control is set visible or enabled dependent on the modes state</remarks>
        Protected Function GetState() As State

            With Me._cfg.Fields

                ' No cache and empty cached data are treated the same way; both mean there is no
                ' grid data.
                Return New State(((Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))))

            End With

        End Function


        ''' <summary> Refreshes the state of the buttons and other controls when the UI is in basic edit mode </summary>
        ''' <remarks>Each control is set visible or enabled dependent on the modes state</remarks>
        Public Sub RefreshState()

            Try

                With Me._cfg.Fields

                    ' Recomputed and cached here. CurrentState hands this copy to child forms
                    ' until the next call.
                    Me._currentState = GetState()

                    ' Resetting first clears any state-based disable left by the previous call, so
                    ' export becomes available again once data is present.
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' state based modifiers
                    If Me._currentState.HasNoGridData Then
                        '  Disable the export report button
                        .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.DisabledModal
                    End If
                    ' Applied only after the state modifier is set; applying earlier would show
                    ' the previous state.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    ' The grid tab has no state modifier here; it is reset and reapplied with no
                    ' state-based change.
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch cex As Common.Structures.ScreenDataException

                Me._cfg.SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(ex)

            Finally

                If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

#End Region

    End Class


End Namespace
