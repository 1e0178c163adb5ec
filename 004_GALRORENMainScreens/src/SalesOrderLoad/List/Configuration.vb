' Runs a list screen of consignment loads, with a filter panel and a grid tab. Configuration is
' the hub: Initialise checks permission, then builds Fields, DataBinder, BusinessLogic, Controller
' and View, each given this Configuration. ShowScreen clears cached filter and grid data, then
' calls Refresh. Refresh reloads filters when needed, decides whether content shows, reloads the
' grid and sets focus. Controller routes control events to BusinessLogic handlers, and State wraps
' a single grid-data flag. Errors in Initialise and Refresh go through SetAbortAndClose, then
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace SalesOrderLoad.List
    ''' <summary>
    ''' Owns the screen's parts and hands itself to each of them, so they reach one another through
    ''' its Friend properties.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Parts are created only when still Nothing, so a repeated Initialise reuses the instances
        ''' built the first time.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' When filters are valid, Refresh copies this flag into IsContentShowing, so it decides
        ''' whether the grid area is shown.
        ''' </summary>
        Private _IsFilterButtonClicked As Boolean
        Private _SpawnParameters As SpawnParameters

        Public Sub New()
            MyBase.New
            ' Starting at True lets the first valid Refresh show content without the filter button
            ' being pressed.
            Me.IsFilterButtonClicked = True
        End Sub

#Region "Properties"
        Public Property IsFilterButtonClicked() As Boolean
            Get
                Return Me._IsFilterButtonClicked
            End Get
            Set(ByVal Value As Boolean)
                Me._IsFilterButtonClicked = Value
            End Set
        End Property

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return Me._SpawnParameters
            End Get
            Set(ByVal Value As SpawnParameters)
                Me._SpawnParameters = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the content panel looked up by id; GetNextControl and SelectNextControl move
        ''' focus within it.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Dim contentPanel As LayoutPanel
                contentPanel = ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
                Return contentPanel
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return MyClass._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return MyClass._dataBinder
            End Get
        End Property

        ''' <summary>
        ''' Reads the base _fields, which stays Nothing until Initialise creates it.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return MyBase._fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                'use hidden button
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


#End Region '"Properties"

#Region "Methods"
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            MyClass.SpawnParameters = spawnParameters
            ' Clearing IsInitialised makes the next Refresh reset super filters, reload the main
            ' filters and apply the spawn filter rule.
            MyClass.IsInitialised = False
            MyClass.ClearAbortAndClose()

            MyBase.ScreenName = "SalesOrderLoad.List"
            MyBase.ScreenTitle = "Consignment Loads"

            ' The permission check comes before the Try block, so a denied user exits without any
            ' part being built and without the Finally handler running.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Loads", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Loads"), _
                 "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If


            'instantiate class variables
            Try
                ' Controller is built after Fields and BusinessLogic because its constructor reads
                ' both to attach handlers. View comes last and is initialised once the default tab
                ' is selected.
                If MyBase._fields Is Nothing Then MyBase._fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                'select first tab
                Me.Fields.Tabs.SelectDefaultTab(True)

                'initialise view
                _view.Initialise()

            Catch ex As ScreenDataException
                ' ScreenDataException supplies its own parameter text and user message; any other
                ' exception passes only the exception and the method name.
                MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Initialise")
            Catch ex As Exception
                MyBase.SetAbortAndClose(ex, , , , , , "Initialise")
            Finally
                ' ClearAbortAndClose ran at the start, so the flag here reflects only failures
                ' raised inside this Try.
                If MyBase.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Each listed control applies its own permission type from its ControlPermissions.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .AddSalesOrderLoadButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .LoadNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FilterSalesOrderLoadStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LoadTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HaulierTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HaulierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterSalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .ScheduledDeliveryDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ScheduledDeliveryDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            'correct for UI Bug which is making things not redraw on poor poor tablet users
            Me.Fields.Tabs.SuspendDrawing()
            ' Events stay suppressed while the caches and grid are cleared, so handlers that
            ' honour this flag do not react to the reset.
            WFSV.IsSuppressEvents = True

            'make sure the cache data is refreshed
            'in case it has been accidentally modified in developement
            FILTER_PANEL_DATA.FilterSalesOrderLoadStatusID_CACHEITEM = Nothing
            ' Nulling each cache item makes the next filter refresh load its list again instead of
            ' reusing held data.
            FILTER_PANEL_DATA.LoadTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.HaulierTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.HaulierID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM = Nothing

            ' The grid cache and rows are cleared so that old rows are not shown before Refresh
            ' decides whether content appears.
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            ' Suppression is lifted before Refresh, so changes Refresh makes to controls raise
            ' their handlers.
            WFSV.IsSuppressEvents = False
            'refresh data - update data and UI based upon cursor data
            Me.Refresh()
            ' Set only after Refresh, so that Refresh still sees IsInitialised as False and
            ' performs its first-time steps.
            MyClass.IsInitialised = True
        End Sub

        ''' <summary>
        ''' Steps: reset and reload filters if needed, choose content visibility, reload the grid on
        ''' the Grid tab, then refresh state, focus, menu counts and the filter panel's collapse
        ''' state.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                'correct for UI Bug which is making things not redraw on poor poor tablet users
                Me.Fields.Tabs.SuspendDrawing()

                'reset super filter values when reinitialised
                If Not MyBase.IsInitialised Then Me.BusinessLogic.ResetSuperFilterValues()

                'refresh required data
                If Not MyBase.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    ' Filters reload on the first refresh, when the binder reports changes, or
                    ' when FILTER_PANEL_DATA rejects the current Fields.
                    _dataBinder.RefreshMainFilters()
                End If

                'refresh the screen still a valid set of filters
                If Not _dataBinder.Filters_IsValid() Then
                    ' Invalid filters hide the content and return to the default tab, whatever
                    ' IsFilterButtonClicked holds.
                    MyBase.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    If Not MyBase.IsInitialised Then
                        ' On the first refresh, a spawn call carrying a visible filter value
                        ' forces the flag to True, so the spawned screen opens with content
                        ' showing.
                        If MyClass.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                            MyClass.IsFilterButtonClicked = True
                        End If
                    End If

                    ' Example: filters valid and IsFilterButtonClicked False gives
                    ' IsContentShowing False, and the grid stays hidden until the flag becomes
                    ' True.
                    MyBase.IsContentShowing = MyClass.IsFilterButtonClicked
                End If

                SetContentPanelVisibility(MyBase.IsContentShowing)

                ' Only the Grid tab triggers a grid reload, and only while content is showing.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If MyBase.IsContentShowing Then
                            Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        ' A failure flagged during the grid reload ends the method here; the
                        ' Finally block still reports it.
                        If MyBase.IsAbortAndClose Then Exit Sub
                End Select

                'reset scrollbars on filter panel
                MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                ' Runs after the grid reload, so state derived from grid data sees the new rows.
                _businessLogic.RefreshState()

                ' Uses InitialControl if set, otherwise the first filter control.
                SelectInitialControl()

                ' Menu items are refreshed only when APSV.IsRefreshMenuCount is set.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content shows and auto-collapse is on;
                ' every other case expands it, passing the visibility flag.
                If MyBase.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
                End If

                'correct for UI Bug which is making things not redraw on poor poor tablet users
                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Refresh")
            Catch ex As Exception
                MyBase.SetAbortAndClose(ex, , , , , , "Refresh")
            Finally
                ' Unlike Initialise, the critical error is reported only when IsNotValidation also
                ' holds.
                If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Depends on Initialise having created _view.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' Key handling belongs wholly to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' These guards cover calls that arrive before Initialise has built Fields and its
            ' tabs.
            If MyClass.Fields Is Nothing Then
                Return
            End If

            If MyClass.Fields.Tabs Is Nothing Then
                Return
            End If

            MyClass.Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If MyClass.Fields Is Nothing Then
                Return
            End If

            If MyClass.Fields.Tabs Is Nothing Then
                Return
            End If

            MyClass.Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Focus and Select are both called on the stored initial control.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If MyBase.InitialControl IsNot Nothing Then
                With MyBase.InitialControl
                    .Focus()
                    .Select()
                End With
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order recursively, skipping controls whose TabStop is False. currentIndex
        ''' rises before the check, so the Nth call sees index N. Starting from 0, the 51st call
        ''' returns Nothing, after 50 controls in a row without a tab stop. Nothing from the panel
        ''' also ends the walk.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control
            nextControl = Me.Screen.GetNextControl(currentControl, isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Uses WinForms SelectNextControl with tab stops only, nested controls included and
            ' wrapping at the end.
            Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button in the expanded filter panel and moves forward to
            ' the next tab-stop control after it.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields

                'toggle visibility of content panel
                Dim mainViewContentPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                ' If the main form's dock has no content panel, neither visibility nor the
                ' collapse button's permission changes.
                If mainViewContentPanel IsNot Nothing Then
                    mainViewContentPanel.Visible = isVisible

                    If isVisible Then
                        ' The collapse button is fully allowed only while content is visible and
                        ' denied while it is hidden.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessFull
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If

            End With
        End Sub
#End Region '"Methods"

    End Class

    ''' <summary>
    ''' Read-only value set only through its constructor; a default State reports HasNoGridData as
    ''' False.
    ''' </summary>
    Public Structure State
        Private _HasNoGridData As Boolean

        Public ReadOnly Property HasNoGridData() As Boolean
            Get
                Return Me._HasNoGridData
            End Get
        End Property


        Public Sub New(ByVal HasNoGridData As Boolean)
            MyClass._HasNoGridData = HasNoGridData
        End Sub
    End Structure

    ''' <summary>
    ''' Holds no state; its constructor only attaches handlers, and config must already hold Fields
    ''' and BusinessLogic.
    ''' </summary>
    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            'wire up events to handlers
            With config
                'buttons
                AddHandler .Fields.AddSalesOrderLoadButton.Click, AddressOf .BusinessLogic.ADDSALESORDERLOADBUTTON_Click
                ' Buttons and grid events map one-to-one to BusinessLogic handlers.
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                'grids
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                'filter panel
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.LoadNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.LoadNoFilterTextBox_TextChanged
                AddHandler .Fields.LoadNoFilterTextBox.Leave, AddressOf .BusinessLogic.LoadNoFilterTextBox_Leave
                ' Enter in each filter control below is routed to FilterButton_Click, so it acts
                ' like pressing the filter button.
                AddHandler .Fields.LoadNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterSalesOrderLoadStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterSalesOrderLoadStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.LoadTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LoadTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LoadTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.HaulierTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HaulierTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.HaulierTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.HaulierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HaulierIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.HaulierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.FilterConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.FilterSalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.FilterSalesOrderIDFilterSelector_TextChanged
                ' The selector's text and its button have separate handlers.
                AddHandler .Fields.FilterSalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.FilterSalesOrderIDFilterSelector_Button_Click
                AddHandler .Fields.FilterSalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ScheduledDeliveryDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateFromFilterDatePicker_ValueChanged
                ' Each date picker also handles Leave as well as ValueChanged, as the load number
                ' text box does.
                AddHandler .Fields.ScheduledDeliveryDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.ScheduledDeliveryDateFromFilterDatePicker_Leave
                AddHandler .Fields.ScheduledDeliveryDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ScheduledDeliveryDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.ScheduledDeliveryDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.ScheduledDeliveryDateToFilterDatePicker_Leave
                AddHandler .Fields.ScheduledDeliveryDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


            End With
        End Sub
    End Class
End Namespace
