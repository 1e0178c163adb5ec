' Drives a screen for choosing assets for a repatriation transfer. Configuration checks the user's
' permission, then builds its helper objects once per instance in Initialise: Fields, DataBinder,
' BusinessLogic, Controller and View. ShowScreen clears cached filter and grid data and then calls
' Refresh. Refresh decides from filter validity, spawn parameters and IsFilterButtonClicked
' whether the content panel shows, and reloads the main-tab grid only when it does. Controller's
' constructor reads config.Fields and config.BusinessLogic to hook control events to handlers, so
' both must exist before it is created. State is an immutable set of flags.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures
Imports GALROREN.Common.WebServices
Imports GALROREN.Main.Extensions

Namespace SalesOrderLine_RepatriationTransfer.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each helper is created only if still Nothing, so a later Initialise call reuses the
        ''' existing instances and the handlers Controller added.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#Region "Public Properties"
        ''' <summary>
        ''' Refresh copies this flag into IsContentShowing once the filters are valid, so while it
        ''' stays False the grid is neither shown nor loaded.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False 'default

        Public Property SpawnParameters As SpawnParameters
#End Region

#Region "Friend Properties"

        ''' <summary>
        ''' Declared without a type, so it is Object and the calls made on it in
        ''' IsCancelButtonActive and GetNextControl are late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
        ''' Shadows hides the base class Fields so callers get this screen's own Fields type, backed
        ''' by _fields set in Initialise.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the content panel's focused control has the Name "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Resets IsInitialised and any earlier abort state before anything else, so the first
        ''' Refresh after this call takes its first-show branches.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "SalesOrderLine_RepatriationTransfer.Details"  'do not change
            ScreenTitle = "Select Assets for Repatriation Transfer"

            'security
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Asset Transfers") = Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Consignment Asset Transfers"} Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Fields is created first because the other helpers take this Configuration and
                ' may read it.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' Controller must come after Fields and BusinessLogic: its constructor reads both
                ' to add event handlers.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' The default tab is chosen before the view initialises; Refresh later picks its
                ' branch from Fields.Tabs.SelectedTab.
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user-facing message on; any
                ' other exception passes only itself.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs on success and on failure, but reports a critical error only when one of
                ' the Catch blocks set the abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies each control's configured permission type to the buttons, the main tab and every
        ''' filter control listed.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            'Main Tab

            With Fields

                .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CurrentServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CurrentSalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .IsNotPendingTransferFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        ''' <summary>
        ''' Drawing is suspended and events are suppressed so that clearing the caches and the grid
        ''' does not fire the handlers that Controller wired.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True

            'reset filters
            SCREENDATA.CacheItem = Nothing
            FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = Nothing

            ' The grid cache is cleared along with the screen and filter caches, so Refresh has to
            ' reload all of them.
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()

            ' Events are switched back on before Refresh so that the controls it refreshes raise
            ' their usual events.
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so Refresh reloads both the controls and the
            ' filters.
            Refresh()

            ' Initial control values are set only after that refresh. IsInitialised then becomes
            ' True, and later refreshes reload only when data is dirty or invalid.
            _dataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Controls are reloaded on first show, when the binder is dirty, or when the
                ' screen data is no longer valid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()

                End If

                ' Filters are reloaded under the same conditions, judged by
                ' FILTER_PANEL_DATA.IsValid against the current Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()

                End If

                ' Content is hidden when the filters are invalid, or on first show when the spawn
                ' carries no call value. Example: on first show with valid filters and no spawn
                ' call value, the panel is hidden and the default tab is selected. A later refresh
                ' with IsFilterButtonClicked True shows it.
                If Not _dataBinder.Filters_IsValid OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)

                Else
                    ' A spawn that carries a visible filter value counts as a filter click, so the
                    ' content shows without the user pressing the button.
                    If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        Me.IsFilterButtonClicked = True
                    End If

                    IsContentShowing = Me.IsFilterButtonClicked

                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the main tab is handled. Its grids reload only when content is showing, and
                ' an abort during that reload ends Refresh at once, though the Finally block still
                ' runs.
                Select Case Fields.Tabs.SelectedTab
                    Case Fields.MainTab.Name
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                            If IsAbortAndClose Then
                                Exit Sub
                            End If

                        End If

                        ' Control permissions are refreshed even when the content is hidden, so
                        ' buttons match the current state either way.
                        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                End Select

                ' After the tab work comes the shared tail: subtitle, filter panel scrollbars,
                ' business state, then the focus that SelectInitialControl gives.
                Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                _businessLogic.RefreshState()
                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on; in every other case it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)

                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)

                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' When aborting outside validation, the dirty flag is cleared and the permissions
                ' are refreshed before the critical error is reported.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    _dataBinder.IsDirty = False
                    _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                    MainForm.ScreenCriticalError(Me)

                End If
            End Try
        End Sub

        ''' <summary>
        ''' The layout is built by View.CreateScreen each time this is called.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Guards against the case where Initialise exited on Access Denied before Fields was
        ''' created.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Focus is set first and Select follows. With no initial control, focus goes to the first
        ''' filter, since the screen starts with its filter controls.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select() 'this invokes GOTFOCUS event
            Else
                SelectFirstFilter() 'the screens first control is a filter
            End If
        End Sub

        ''' <summary>
        ''' Walks the content panel's tab order from currentControl and skips controls whose TabStop
        ''' is False, recursing once per skipped control. The counter stops the walk after 50 calls
        ''' by default. Example: starting from index 0, the 51st call returns Nothing. If the panel
        ''' has no next control, Nothing comes back at once.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim result As Control = Screen.GetNextControl(currentControl, isForward)
            If result IsNot Nothing AndAlso Not result.TabStop Then
                Return GetNextControl(result, isForward, currentIndex, limit)
            Else
                Return result
            End If
        End Function

        ''' <summary>
        ''' The three True arguments are the WinForms tabStopOnly, nested and wrap flags, so focus
        ''' can enter child containers and wrap at the end.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub

        ''' <summary>
        ''' The search starts just after the collapse button inside the expanded filter panel, so
        ''' the first tab-stop control after that button gets focus.
        ''' </summary>
        Friend Sub SelectFirstFilter()
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' The panel is looked up through the main form's dock. If it is not found, neither its
        ''' visibility nor the collapse button's permission changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                Dim panel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If panel IsNot Nothing Then

                    panel.Visible = isVisible
                    ' The collapse button gets full access only while content is visible, so the
                    ' filter panel cannot be collapsed over a hidden content area.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.FullAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

    End Class


    ''' <summary>
    ''' Read-only auto-properties, so the constructor assigns them through their implicit underscore
    ''' backing fields; a value cannot change once built.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoGridData As Boolean
        Public ReadOnly Property HasNoLocationIDFilter As Boolean
        Public ReadOnly Property IsNotOpenTransfer As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, HasNoGridData As Boolean, HasNoLocationIDFilter As Boolean, IsNotOpenTransfer As Boolean)
            _Add = Add
            _Edit = Edit
            _HasNoGridData = HasNoGridData
            _HasNoLocationIDFilter = HasNoLocationIDFilter
            _IsNotOpenTransfer = IsNotOpenTransfer
        End Sub
    End Structure


    ''' <summary>
    ''' Handlers are added once in the constructor, and Initialise creates Controller only when none
    ''' exists, so no event is subscribed twice.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.EditSalesOrderButton.Click, AddressOf .BusinessLogic.EDITSALESORDERBUTTON_Click

                AddHandler .Fields.Main_SalesOrderTransferLine_AddAllButton.Click, AddressOf .BusinessLogic.Main_SalesOrderTransferLine_AddAllButton_Click

                ' All grid events go to BusinessLogic handlers of matching name.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Each filter control except the IsNotPendingTransfer check box also sends
                ' EnterKeyPressed to FilterButton_Click, so pressing Enter in a filter acts like
                ' the filter button.
                AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.HandlingUnitStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.FilterAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.CurrentServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrentServiceContractIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.CurrentServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.CurrentSalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.CurrentSalesOrderIDFilterSelector_TextChanged
                ' The sales order selector's button has its own Click handler, apart from the
                ' selector's TextChanged and Enter handlers.
                AddHandler .Fields.CurrentSalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.CurrentSalesOrderIDFilterSelector_Button_Click
                AddHandler .Fields.CurrentSalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.IsNotPendingTransferFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotPendingTransferFilterCheckBox_ToggleStateChanged
            End With
        End Sub
    End Class


End Namespace
