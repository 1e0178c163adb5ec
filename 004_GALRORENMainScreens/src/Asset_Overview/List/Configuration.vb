' Runs the Asset Overview list screen. Initialise checks the user's permission, creates the
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View objects, and hands each of
' them this Configuration so they share its state. ShowScreen clears the cached filter and grid
' data and then calls Refresh. Refresh rebuilds the filters when needed, decides whether the
' content panel is shown, loads the grid for the selected tab and collapses or expands the filter
' panel. Controller must be built after Fields and BusinessLogic, because its constructor reads
' both to attach event handlers.
Imports GALROREN.Main.Screens.Asset_Overview.List.Fields
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base

Namespace Asset_Overview.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each of these is created once in Initialise and kept across later Initialise calls.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Refresh shows the content panel only while this is True.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
    Friend ReadOnly Property Screen As Object
        Get
            ' The content panel is looked up by id on every access. Because it is typed as Object,
            ' calls such as ActiveControl, GetNextControl and SelectNextControl on it are late
            ' bound.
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

    Friend ReadOnly Property Fields As Fields
        Get
            ' _fields belongs to the base class and is filled with a Fields instance by
            ' Initialise, so this cast depends on Initialise having run.
            Return CType(_fields, Fields)
        End Get
    End Property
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

#Region " Public Methods"

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        ' The cast sits outside the Try, so a spawn parameter of another type is not turned into
        ' an abort-and-close.
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

        ' Clears the initialised and abort flags before anything else, so a repeated Initialise
        ' starts from a clean state.
        IsInitialised = False
        ClearAbortAndClose()
        ScreenName = "Asset_Overview.List"
        ScreenTitle = "Asset Overview"

        ' The permission check comes before any object is created. On AccessDenied the method
        ' returns with IsInitialised still False.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Overview", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Overview"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try
            ' The Nothing checks make later calls reuse the existing objects. Because of this,
            ' Controller's AddHandler wiring runs only once and handlers are never attached twice.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' Custom methods are initialised before the default tab is selected and the view is
            ' built.
            _customMethods.Initialise()
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex2 As System.Exception
            SetAbortAndClose(ex2)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the stored permission type to eight controls: the two action buttons and the end
    ''' button, the grid tab, and the four filter controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .EditStockLocation_CompleteButton.ControlPermissions.ApplyPermissionType()
            .AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()
            .AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .InStockStockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            .InStockStockLayerStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            .ManufactureYearFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while the cached filter items and the grid are cleared, so
        ' handlers attached by Controller do not react to the clearing.
        WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ManufactureYear_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh always rebuilds the main filters. It also
        ' hides the content unless the spawn parameters carry a spawn call value.
        Refresh()
        IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()

        Try
            Me.Fields.Tabs.SuspendDrawing()

            '1) Update the filter choices, buttons, labels ..
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

            '2) Check & set ..

            'a) Visiblility of the content panel 
            If Not _dataBinder.Filters_IsValid() OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                'Must have valid filters first .. 
                IsContentShowing = False
                ' Content is hidden when the filters are invalid, or on the first refresh when
                ' there is no spawn call value. For example, the first ShowScreen with valid
                ' filters and a spawn call value skips this branch and goes to the Else.
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                'User has clicked the Filter button at least once .. 
                If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                ' A spawn call with a visible filter value counts as a Filter click, so a spawned
                ' screen shows its data without the user pressing Filter.
                IsContentShowing = IsFilterButtonClicked
            End If
            ' Also sets the collapse button's modal permission to match the visibility, through
            ' SetContentPanelVisibility.
            SetContentPanelVisibility(IsContentShowing)

            'b) Selected tab active
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid" '.. Main grid tab selected (only one for now)
                    ' The grid is loaded only while the content is showing. If that load sets the
                    ' abort flag, Exit Sub still runs the Finally below.
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    If IsAbortAndClose Then Exit Sub
            End Select


            '3) Refresh the state and adjust the screen lay-out as necessary 
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            ' State is refreshed after the grid load, so it reflects whatever data was just
            ' loaded.
            _businessLogic.RefreshState()
            SelectInitialControl()
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            ' The filter panel collapses only when the content is showing and the auto-collapse
            ' setting is on. In every other case it is expanded.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex2 As System.Exception
            SetAbortAndClose(ex2)
        Finally
            ' Drawing is resumed on every path out, including exceptions and the early Exit Sub.
            Me.Fields.Tabs.ResumeDrawing()
            ' Unlike Initialise, a critical error is reported here only when IsNotValidation is
            ' also True.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        ' _view is assigned in Initialise, so this relies on Initialise having run first.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Both guards matter: Fields is Nothing before Initialise, and Tabs may not exist yet.
        If (Fields IsNot Nothing) AndAlso (Fields.Tabs IsNot Nothing) Then
            Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If (Fields IsNot Nothing) AndAlso (Fields.Tabs IsNot Nothing) Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

#End Region

#Region " Friend / Private Methods"
    ''' <summary>
    ''' When no initial control is set, focus falls back to the first tab stop in the expanded
    ''' filter panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Recursively skips controls whose TabStop is False. currentIndex counts the lookups, so with
    ''' the default limit of 50 the 51st call returns Nothing; this stops a cycle made only of
    ''' non-tab-stop controls. Nothing is also returned when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        ' useful since .NET doesn't allow SelectNextControl to select UserControl ..
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim c As System.Windows.Forms.Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If (c IsNot Nothing) AndAlso (Not c.TabStop) Then
            Return GetNextControl(c, isForward, currentIndex, limit)
        Else
            Return c
        End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' Moves through tab stops only, including nested children, and wraps at the end.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstFilter()
        ' The search starts at the collapse button and moves forward with wrapping, so focus lands
        ' on the first tab stop after that button in the expanded filter panel.
        CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), System.Windows.Forms.Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Me.Fields
            ' If the content panel is not found, neither its visibility nor the collapse button's
            ' permission changes.
            Dim p As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If p IsNot Nothing Then
                CType(p, System.Windows.Forms.Control).Visible = isVisible
                'CHANGE .. if collapsing then nobody can expand ("FilterPanelCollapseButton" is in the expanded panel)
                If isVisible Then .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Else .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            End If

        End With
    End Sub

#End Region

End Class

#Region " State Struct"

''' <summary>
''' Flags whose values are set only through this constructor, because ReadOnly auto-properties can
''' be assigned only there.
''' </summary>
Public Structure State
    Public ReadOnly Property HasNoGridData As Boolean
    Public ReadOnly Property HasNoInStockStockCageStockLocationNameFilter As Boolean
    Public ReadOnly Property HasNoLocationIDFilter As Boolean
    Public Sub New(HasNoGridData As Boolean, HasNoInStockStockCageStockLocationNameFilter As Boolean, HasNoLocationIDFilter As Boolean)
        Me.HasNoGridData = HasNoGridData
        Me.HasNoInStockStockCageStockLocationNameFilter = HasNoInStockStockCageStockLocationNameFilter
        Me.HasNoLocationIDFilter = HasNoLocationIDFilter
    End Sub
End Structure
#End Region

#Region " Controller"

''' <summary>
''' Wires control events to BusinessLogic handlers and keeps no reference to the configuration
''' afterwards.
''' </summary>
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config
            AddHandler .Fields.EditStockLocation_CompleteButton.Click, AddressOf .BusinessLogic.EDITSTOCKLOCATION_COMPLETEBUTTON_Click
            AddHandler .Fields.AssetStorage_AddButton.Click, AddressOf .BusinessLogic.AssetStorage_AddButton_Click
            AddHandler .Fields.AssetStorage_EndButton.Click, AddressOf .BusinessLogic.AssetStorage_EndButton_Click

            '1) Grid

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' Double-clicking a row and clicking a grid button go to separate handlers.
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            '2) Filter / Collapse Filter Panels
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            '3) Filter values ..
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in any of the four filter controls runs the same handler as the
            ' Filter button.
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.InStockStockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockStockCageStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.InStockStockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.InStockStockLayerStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockStockLayerStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.InStockStockLayerStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ManufactureYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ManufactureYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        End With


    End Sub

End Class

#End Region

End Namespace
