' Runs the consignment order list screen. Configuration builds the screen's collaborators, checks
' the user's access, shows and refreshes the screen, and moves focus and tabs. Controller connects
' control events to BusinessLogic handlers, and State holds one read-only flag. Initialise must
' run first: it creates Fields, DataBinder, BusinessLogic, Controller and View in that order.
' ShowScreen then clears cached filter and grid data and calls Refresh, which decides whether
' results are shown before IsInitialised becomes true. The methods share IsInitialised,
' IsContentShowing, IsFilterButtonClicked, SpawnParameters and the FILTER_PANEL_DATA and GRID_DATA
' caches.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utils
Imports GALROREN.Main.Screens.SalesOrder.List

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Namespace SalesOrder.List
    Public Class Configuration
        Inherits Base.Configuration

#Region "VARIABLES"

        ''' <summary>
        ''' Each collaborator is Nothing until Initialise creates it, and later Initialise calls
        ''' reuse it rather than replacing it.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Refresh reads this when the filters are valid, and it alone then decides whether results
        ''' are shown. Refresh sets it to True when the spawn parameters carry a visible filter
        ''' value.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False

        Private _SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Initialise assigns this, and Refresh reads HasSpawnCallValue and
        ''' HasVisibleFilterSpawnCallValue from it to decide whether to filter automatically.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Returns the content panel found by its id. The property has no declared type, so it is
        ''' Object, and members such as ActiveControl and GetNextControl are resolved late.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property
        ''' <summary>
        ''' Casts the base class's _fields to this screen's Fields type. It is Nothing until
        ''' Initialise creates it.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property
        ''' <summary>
        ''' True when the focused control on the content panel is named "CancelButton", which is a
        ''' comparison by name rather than by reference.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "METHODS"

        ''' <summary>
        ''' Stores the spawn parameters and resets the abort flag. It then names the screen and
        ''' checks access before creating any collaborator. Each collaborator receives this
        ''' configuration, so later ones can reach earlier ones through its properties.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParams As ISpawnParameters)

            Me.SpawnParameters = spawnParams

            IsInitialised = False
            ' Clearing the flag here means a stale abort from an earlier run cannot trigger the
            ' critical-error call in the Finally block below.
            ClearAbortAndClose()
            ScreenName = "SalesOrder.List"
            ScreenTitle = "Consignment Orders"

            ' A denied user gets AccessDenied and leaves before Fields or the other collaborators
            ' exist. That leaves them Nothing for any later call that reads them.
            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Order List", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Order List"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                If Not _fields Is Nothing Then
                Else
                    _fields = New Fields(Me)
                End If
                If Not _dataBinder Is Nothing Then
                Else
                    _dataBinder = New DataBinder(Me)
                End If
                If Not _businessLogic Is Nothing Then
                Else
                    _businessLogic = New BusinessLogic(Me)
                End If
                If Not _controller Is Nothing Then
                Else
                    ' Controller subscribes to events on Fields controls and BusinessLogic
                    ' handlers, so both must already exist when it is constructed.
                    _controller = New Controller(Me)
                End If
                If Not _view Is Nothing Then
                Else
                    _view = New View(Me)
                End If

                ' The default tab is chosen before the view initialises.
                Me.Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch se As ScreenDataException
                ' A ScreenDataException supplies its own parameter text and user message. Any
                ' other exception is logged with defaults only.
                SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, , , "Initialise")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , , "Initialise")
            Finally
                ' Runs after success or failure alike and reports a critical error whenever either
                ' catch, or an earlier step, set the abort flag.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
        ''' <summary>
        ''' Applies stored permissions to each action and filter control in turn. A control added to
        ''' Fields stays unaffected unless it is also listed here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderLoadIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .FilterSalesOrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OriginatorClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DeliveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .IsChargeableFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        ''' <summary>
        ''' Drawing is suspended here and resumed in Refresh's Finally block. Events are suppressed
        ''' while the cached combo items and grid data are discarded, then re-enabled before Refresh
        ''' runs.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()

            ' Screen Level
            Settings.WFSV.IsSuppressEvents = True

            ' Filter Level
            FILTER_PANEL_DATA.FilterSalesOrderStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.SalesOrderTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = Nothing

            ' Grid Level
            GRID_DATA.CacheItem = Nothing
            ' The grid is emptied so no rows from an earlier visit stay visible before the refresh
            ' below decides whether to load data.
            Fields.Grid.Clear()

            ' Screen Level
            Settings.WFSV.IsSuppressEvents = False

            Refresh()

            ' Set only after the first Refresh, so that Refresh treats this pass as a first load:
            ' it resets super filter values and always rebuilds the filters.
            IsInitialised = True
        End Sub
        ''' <summary>
        ''' Rebuilds the filters when needed and decides whether results are shown. It then loads
        ''' the grid tab, restores focus and sets the filter panel's collapsed state.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                Fields.Tabs.SuspendDrawing()

                ' GetNewSuperFilterValue is only used for bound controls, so clear it out when first loading screen.
                If Not IsInitialised Then BusinessLogic.ResetSuperFilterValues()

                ' Refresh filters and grid
                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' Runs on first load, when the binder reports unsaved filter changes, or when
                    ' the cached filter panel data no longer matches the fields.
                    DataBinder.RefreshMainFilters()
                End If

                ' Do not auto filter when filter parameters are spawned
                If Not DataBinder.Filters_IsValid() OrElse Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised Then
                    ' AndAlso binds tighter than OrElse, so results are hidden when the filters
                    ' are invalid, or on first load without a spawn call value. For example, a
                    ' first load with valid filters but no spawn value hides results. The same
                    ' filters after initialisation take the other branch.
                    IsContentShowing = False ' No autofilter - Non Specified Hd_ClientID
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' A spawned visible filter counts as a press of the filter button, so results
                    ' show at once. Otherwise results show only if the button was pressed earlier.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue = True Then IsFilterButtonClicked = True
                    IsContentShowing = IsFilterButtonClicked
                End If

                ' Also sets whether the collapse button can be used; see
                ' SetContentPanelVisibility.
                SetContentPanelVisibility(IsContentShowing)

                ' Only the "Grid" tab has refresh logic. Its grid data loads only while results
                ' are showing.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        ' Leaving early skips focus, state and panel updates, but the Finally
                        ' block still resumes drawing.
                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                BusinessLogic.RefreshState()

                SelectInitialControl()

                ' Menu item counts are refreshed only when the application-wide flag asks for it.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                ' The filter panel collapses only when results are showing and auto-collapse is
                ' enabled. In every other case it is expanded.
                If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch se As ScreenDataException
                SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, , , "Refresh")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , , "Refresh")
            Finally
                ' A critical error is reported only when IsNotValidation is also true.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
                ' Fields or its Tabs can be Nothing if Refresh runs before Initialise built them,
                ' so drawing is resumed only when both exist.
                If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.ResumeDrawing()
            End Try

        End Sub
        ''' <summary>
        ''' Delegates to View, which exists only after Initialise.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function
        ''' <summary>
        ''' Forwards key handling to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' Moves to the next tab, and does nothing before Fields and its Tabs exist.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Not Fields Is Nothing Then
                If Not Fields.Tabs Is Nothing Then
                    Fields.Tabs.SelectNext()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Moves to the previous tab under the same Nothing checks as SelectNext.
        ''' </summary>
        Public Overrides Sub SelectPrevious()
            If Not Fields Is Nothing Then
                If Not Fields.Tabs Is Nothing Then
                    Fields.Tabs.SelectPrevious()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Focuses InitialControl when one is set. Otherwise focus goes to the first filter
        ''' control.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub
        ''' <summary>
        ''' Walks forward or backward from currentControl, skipping controls whose TabStop is False.
        ''' Each call adds one to currentIndex, and a call whose index passes limit returns Nothing.
        ''' With the defaults, the first call uses index 1 and the 50th uses index 50. If all 50
        ''' lookups find non-tab-stop controls, the 51st call returns Nothing. It also returns
        ''' Nothing when the panel has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
            If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            End If
            Return nextControl
        End Function
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' The three True arguments mean tab stops only, nested children included, and wrapping
            ' at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub
        Friend Sub SelectFirstFilter()
            ' Starting from the collapse button and moving forward with wrap focuses the first
            ' tab-stop control after it in the expanded filter panel.
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub
        ''' <summary>
        ''' Shows or hides the docked content panel. The collapse button is editable only while
        ''' results are visible, so the filter panel cannot be collapsed over an empty screen. If
        ''' the panel is not docked, neither the visibility nor the button permission changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If Not layoutPanel Is Nothing Then
                    layoutPanel.Visible = isVisible
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' Holds one flag, set only through the constructor. The auto-property's backing field
    ''' _HasNoGridData is written there.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoGridData() As Boolean
        Public Sub New(ByVal HasNoGridData As Boolean)
            _HasNoGridData = HasNoGridData
        End Sub

    End Structure
    ''' <summary>
    ''' Subscribes BusinessLogic handlers to Fields control events when constructed. Initialise
    ''' builds it only once per Configuration, so each handler is attached once. EnterKeyPressed on
    ''' every filter control runs FilterButton_Click, so pressing Enter in any filter acts like the
    ''' filter button.
    ''' </summary>
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                ' CREATE BUTTON EVENTHANDLERS
                AddHandler .Fields.AddSalesOrderButton.Click, AddressOf .BusinessLogic.ADDSALESORDERBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                ' CREATE GRID EVENTHANDLERS
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' FILTER PANEL
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SalesOrderLoadIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderLoadIDFilterSelector_TextChanged
                AddHandler .Fields.SalesOrderLoadIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderLoadIDFilterSelector_Button_Click
                AddHandler .Fields.SalesOrderLoadIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterSalesOrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterSalesOrderStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterSalesOrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.OriginatorClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginatorClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OriginatorClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SalesOrderTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SalesOrderTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientInvoiceGroupTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DeliveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_ValueChanged
                ' Both date pickers handle Leave as well as ValueChanged, so leaving the field is
                ' a separate event from changing the value.
                AddHandler .Fields.DeliveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_Leave
                AddHandler .Fields.DeliveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DeliveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.DeliveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_Leave
                AddHandler .Fields.DeliveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.IsChargeableFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsChargeableFilterCheckBox_ToggleStateChanged

            End With

        End Sub
    End Class
End Namespace
