' Builds and drives the warehouse stock location details screen. Initialise creates the Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View objects, passing itself to each so
' they share its flags and properties. The Controller constructor then routes control events to
' BusinessLogic handlers. ShowScreen clears cached filter and grid data with events suppressed and
' then calls Refresh. Refresh reloads filters when needed, decides whether the content panel
' shows, applies spawn values on the first pass, and refreshes the selected tab's grids.
' Initialise must run first, because the later methods dereference the objects it creates.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Structures
Imports System.Windows.Forms
Imports GALROREN.Common.Constants
Imports GALROREN.Common.extensions
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.DataConstructs
Imports GALROREN.Common.regexHelper
Imports System.Drawing

Namespace StockLocation_Summary.Details
    ''' <summary>
    ''' Screen-level hub that overrides the base screen lifecycle and gives the helper objects one
    ''' shared place to read flags, fields and spawn values from.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each helper is created only while it is still Nothing, so a repeated Initialise reuses
        ''' the same instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>Used by the ScreenTabFilterChanged to identify that the events have been suppressed</summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

        ''' <summary>
        ''' Reset in Initialise and set True only after the item tab's grids refresh without
        ''' aborting; while it is False, Refresh reloads the item tab filters.
        ''' </summary>
        Public Property StockLocation_ItemTab_IsInitialised As Boolean = False


        ''' <summary>
        ''' Determine if the user pressed the filter button
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False

        ''' <summary>
        ''' Set in Initialise; Refresh reads its spawn-call flags and the three item-tab filter
        ''' values from it.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
        ''' <summary>
        ''' Declared without a type, so it returns Object and members called on it are resolved at
        ''' run time; it is looked up afresh on each access.
        ''' </summary>
        Friend ReadOnly Property Screen()
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' True only when the content panel's focused control is named "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Resets the flags first, so the next Refresh takes its first-time branches. It checks
        ''' permission before creating anything, then builds the helpers and initialises the view.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            StockLocation_ItemTab_IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "StockLocation_Summary.Details"
            ScreenTitle = "Warehouse Stock Locations"

            ' A denied user leaves before the Try, so the helpers are not built on a first call
            ' and the Finally error report does not run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Warehouse Reports") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Warehouse Reports"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                ' Creating each helper only once also keeps the Controller from attaching its
                ' event handlers a second time on re-initialisation.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' Built after Fields and BusinessLogic, because its constructor reads both to
                ' attach handlers.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Custom methods are initialised before the default tab is selected and before the
                ' view initialises.
                _customMethods.Initialise()

                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                ' ScreenDataException supplies parameter text and a user-facing message for the
                ' abort; any other exception is recorded with the exception alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Reports a critical error only when one of the catches above set the abort flag,
                ' since ClearAbortAndClose cleared it at the start.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies the stored permission type to each export button, both tabs and every filter
        ''' control, so access rules take effect before first use.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .StockLocation_Summary_ExportToExcelButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_Item_ExportToExcelButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_SummaryTab.ControlPermissions.ApplyPermissionType()
                .StockLocation_ItemTab.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HasAssetFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .HasNoAssetFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .StockLocation_Item_StockLocationTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        ''' <summary>
        ''' Events are suppressed while caches and combo values are cleared, so clearing
        ''' SelectedValue does not trigger the BusinessLogic change handlers.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True
            ' Clear any data from the screen form cache
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM = Nothing
            Me.Fields.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
            TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationTypeID_CACHEITEM = Nothing
            Me.Fields.StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValue = Nothing
            Me.Fields.StockLocation_Item_LocationIDFilter = Nothing
            StockLocation_SummaryGrid_DATA.CacheItem = Nothing
            Me.Fields.StockLocation_SummaryGrid.Clear()
            StockLocation_ItemGrid_DATA.CacheItem = Nothing
            Me.Fields.StockLocation_ItemGrid.Clear()
            StockLocation_ItemReportGrid_DATA.CacheItem = Nothing
            Me.Fields.StockLocation_ItemReportGrid.Clear()

            ' IsInitialised is set only after Refresh, so this Refresh call still runs the
            ' first-time filter load and spawn-value branches.
            WFSV.IsSuppressEvents = False
            Refresh()
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' Each step depends on the one before: filters, then content visibility, then spawn
        ''' values, then grids for the selected tab, then state, focus, menu and filter panel.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' Filters reload on the first pass, after the data binder is marked dirty, or when
                ' the cached filter data no longer matches Fields.
                If Not IsInitialised OrElse
                _dataBinder.IsDirty OrElse
                Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    'Populate the filters if this is the first time, OR the data binder is dirty OR the cache data is not valid
                    _dataBinder.RefreshMainFilters()
                End If

                ' Content is hidden when the filters are invalid, or on a first show with no spawn
                ' value. For example, opening from a menu gives IsInitialised False and
                ' HasSpawnCallValue False, so the default tab is selected without filling grids.
                ' Otherwise visibility follows IsFilterButtonClicked, which a visible-filter spawn
                ' value forces True.
                If Not _dataBinder.Filters_IsValid OrElse
                       (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then

                    IsContentShowing = False

                    ' Do not fill the grids automatically
                    Me.Fields.Tabs.SelectDefaultTab(False)

                Else

                    'Set Filter Button Icon Panel Message according to Visible Filter Spawn Call value
                    If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Spawn values go into the item-tab filters only on the first pass. The
                ' in-progress flag is raised around the assignments so the combo change handlers
                ' can tell they were set from code.
                If Not IsInitialised Then

                    If SpawnParameters.IsStockLocation_ItemTab = True Then
                        Me.Fields.Tabs.SelectTab("StockLocation_Item")
                        'Stops the SelectedValueChanged events from firing incorrectly
                        Me.IsScreenTabFilterRefreshInProgress = True

                        If SpawnParameters.StockLocation_Item_StockLocationStockLocationID IsNot Nothing Then
                            Me.Fields.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue = SpawnParameters.StockLocation_Item_StockLocationStockLocationID
                        End If
                        If SpawnParameters.StockLocation_Item_StockLocationTypeID IsNot Nothing Then
                            Me.Fields.StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValue = SpawnParameters.StockLocation_Item_StockLocationTypeID
                        End If
                        If SpawnParameters.StockLocation_Item_LocationID IsNot Nothing Then
                            Me.Fields.StockLocation_Item_LocationIDFilter = SpawnParameters.StockLocation_Item_LocationID
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False
                    End If

                End If

                ' Grids refresh only for the tab now selected; the other tab refreshes when it is
                ' later selected and Refresh runs for it.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "StockLocation_Summary"
                        'Attempt Refresh of Grids only when in content mode
                        If IsContentShowing Then _businessLogic.RefreshGrids_StockLocation_SummaryTab(Nothing, Nothing)
                        ' Leaving on abort skips the rest of Refresh, but the Finally block still
                        ' runs.
                        If Me.IsAbortAndClose Then Exit Sub
                    Case "StockLocation_Item"

                        'Check if we need to pick up filters data
                        Me.IsScreenTabFilterRefreshInProgress = True
                        ' Item tab filters reload on the tab's first refresh or when their cached
                        ' data is invalid, with the in-progress flag raised so
                        ' SelectedValueChanged handlers can tell it is a refresh.
                        If Not StockLocation_ItemTab_IsInitialised OrElse
                        Not TAB_STOCKLOCATION_ITEM_FILTER_DATA.IsValid(Me.Fields) Then
                            _dataBinder.RefreshTabFilters_StockLocation_ItemTab()
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False

                        'Attempt Refresh of Grids only when in content mode
                        If IsContentShowing Then _businessLogic.RefreshGrids_StockLocation_ItemTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        ' Marked only after a grid refresh that did not abort, so a failed first
                        ' attempt reloads the tab filters next time.
                        StockLocation_ItemTab_IsInitialised = True
                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' Runs after the grids refresh, then focus moves to InitialControl or to the first
                ' filter.
                _businessLogic.RefreshState()

                'If no initial Control specified go to first filter
                SelectInitialControl()

                ' Update menu
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' Collapses the filter panel only when content is showing and auto-collapse is
                ' enabled; in every other case the panel is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel
                    ' Collapse filter panel
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                'Display Critical Error only if not a Validation Error
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Screen layout comes entirely from the View helper.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function
        ''' <summary>
        ''' Key handling is delegated to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Guards against calls that arrive before Initialise has built Fields or its tabs.
        ''' </summary>
        Public Overrides Sub SelectNext()
            ' Is the component initialised
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectNext()
                End If
            End If
        End Sub
        Public Overrides Sub SelectPrevious()
            ' Is the component initialised
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectPrevious()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Focuses and selects the base InitialControl when one is set; otherwise it falls back to
        ''' the first filter control.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If MyBase.InitialControl IsNot Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Steps through the content panel's tab order, skipping controls whose TabStop is False,
        ''' and gives up after limit steps. With limit 50, the count becomes 1 on the first call and
        ''' Nothing is returned on the 51st call. It also returns Nothing when the panel has no next
        ''' control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control,
                                                  isForward As Boolean,
                            Optional currentIndex As Integer = 0,
                            Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            End If
            Return nextControl
        End Function
        ''' <summary>
        ''' Unlike GetNextControl, this moves focus, visits only tab-stop controls, looks into
        ''' nested containers and wraps at the end.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        ''' <summary>
        ''' Starts from the collapse button inside the expanded filter panel and selects the next
        ''' tab-stop control after it, wrapping if none follows.
        ''' </summary>
        Friend Sub SelectFirstFilter()
            DirectCast(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub
        ''' <summary>
        ''' When the content panel is hidden, the collapse button's modal permission becomes
        ''' AccessDenied; when it is shown, the permission returns to Normal. If the dock has no
        ''' content panel, nothing changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel IsNot Nothing Then
                    contentPanel.Visible = isVisible
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If

                End If
            End With
        End Sub

    End Class

    ''' <summary>
    ''' Immutable pair of flags for whether each grid has no data, set only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoStockLocation_ItemGridData As Boolean
        Public ReadOnly Property HasNoStockLocation_SummaryGridData As Boolean
        Public Sub New(HasNoStockLocation_ItemGridData As Boolean,
                         HasNoStockLocation_SummaryGridData As Boolean)

            Me.HasNoStockLocation_ItemGridData = HasNoStockLocation_ItemGridData
            Me.HasNoStockLocation_SummaryGridData = HasNoStockLocation_SummaryGridData

        End Sub
    End Structure

    ''' <summary>
    ''' All the wiring happens in the constructor, so creating a second Controller for the same
    ''' Fields would attach every handler again.
    ''' </summary>
    Public Class Controller
        Public Sub New(config As Configuration)
            With config

                ' Attach event handlers for screen events
                ' Control change events are attached to Event Handlers defined in BusinessLogic, otherwise they are simply attached to controls

                ' Screen Event handlers
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Control Event Handlers
                ' Buttons
                AddHandler .Fields.StockLocation_Summary_ExportToExcelButton.Click, AddressOf .BusinessLogic.StockLocation_Summary_ExportToExcelButton_Click
                ' Each export button has its own handler, one per tab's grid.
                AddHandler .Fields.StockLocation_Item_ExportToExcelButton.Click, AddressOf .BusinessLogic.StockLocation_Item_ExportToExcelButton_Click

                ' Grids
                AddHandler .Fields.StockLocation_SummaryGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_SummaryGrid_ButtonClick
                ' Both grids route button clicks and row double-clicks to their own BusinessLogic
                ' handlers.
                AddHandler .Fields.StockLocation_SummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_SummaryGrid_RowDoubleClick
                AddHandler .Fields.StockLocation_ItemGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_ItemGrid_ButtonClick
                AddHandler .Fields.StockLocation_ItemGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_ItemGrid_RowDoubleClick

                ' Filter Buttons 
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Filter panel buttons: filter, clear, collapse and expand.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Filter Combo Boxes
                ' Filters
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in the location combo runs the same handler as clicking the
                ' filter button.
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each asset check box has its own toggle handler.
                AddHandler .Fields.HasAssetFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasAssetFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.HasNoAssetFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoAssetFilterCheckBox_ToggleStateChanged

                ' Tabs Filters
                AddHandler .Fields.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocation_Item_StockLocationStockLocationIDFilterComboBox_SelectedValueChanged
                ' Both item-tab combos fire SelectedValueChanged when Refresh sets them from code,
                ' which is why Refresh raises IsScreenTabFilterRefreshInProgress around those
                ' assignments.
                AddHandler .Fields.StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocation_Item_StockLocationTypeIDFilterComboBox_SelectedValueChanged

            End With
        End Sub
    End Class

End Namespace
