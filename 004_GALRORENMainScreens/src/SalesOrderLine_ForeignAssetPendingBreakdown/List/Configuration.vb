' Sets up and runs a list screen that shows a breakdown of pending foreign assets, filtered by
' client, status, sales order, asset type, serial number and location. Initialise checks the
' user's permission and then creates the Fields, DataBinder, BusinessLogic, Controller and View
' helpers once, each handed this configuration as its back-reference. ShowScreen clears the cached
' filter and grid data while events are suppressed, then calls Refresh. Refresh reloads the
' filters when needed and decides from filter validity whether the content panel shows. It then
' refreshes only the selected tab, restores focus and collapses or expands the filter panel, while
' Controller wires control events to BusinessLogic handlers.
Imports RalnoRo
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_ForeignAssetPendingBreakdown.List

  ''' <summary>
  ''' Screen-specific configuration on top of the shared WinForms base; the other helper classes
  ''' reach shared state and each other through this object.
  ''' </summary>
  Public Class Configuration
    Inherits WinForms.Base.Configuration

#Region " Class Fields "

    ''' <summary>
    ''' Helper references are created on the first Initialise only and kept across later Initialise
    ''' calls, so each configuration holds a single instance of each.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _IsFilterButtonClicked As Boolean
    Private _SpawnParameters As SpawnParameters

#End Region

    ''' <summary>
    ''' Starts with IsFilterButtonClicked True, so the first Refresh with valid filters shows the
    ''' content panel without the user pressing Filter.
    ''' </summary>
    Public Sub New()
      IsFilterButtonClicked = True
    End Sub

#Region " Properties "

#Region " ScreenSpecific "

    Public Property IsFilterButtonClicked As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Looks the content panel up by id on every read instead of caching it; typed Object, so
    ''' members such as ActiveControl and GetNextControl are resolved late at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' Shadows the base Fields to expose _fields typed as this screen's Fields class.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property
    ''' <summary>
    ''' True only when the content panel's focused control is named "CancelButton"; it depends on
    ''' Screen resolving and having an active control.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property
#End Region

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      Me.SpawnParameters = spawnParameters
      ' Resetting IsInitialised makes the next Refresh reload the main filters and apply any
      ' visible filter value from the spawn call.
      IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "SalesOrderLine_ForeignAssetPendingBreakdown.List"
      ScreenTitle = "Foreign Assets (Pending) Breakdown"

      ' The permission check runs before any helper is built, so a denied user leaves without
      ' Fields or handlers being created.
      If WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Foreign Asset Handling", False) = WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Foreign Asset Handling"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try

        ' Attach the objects to the first Initialisation 
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If

        ' Order matters: Controller's constructor attaches BusinessLogic handlers to Fields
        ' controls, so Fields, DataBinder and BusinessLogic must exist before it, and View is
        ' created last.
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        'Send the Focus to the first tab as setup in the "Designer"
        Fields.Tabs.SelectDefaultTab(True)

        ' Basic Screen Hook ups and Setups
        _view.Initialise()

      Catch ex As ScreenDataException
        ' ScreenDataException carries user-facing text; either catch sets the abort flag, and
        ' Finally then reports the critical error to the main form.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Applies configured permission types to the export button, the grid tab and the six filter
    ''' controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ExportReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ForeignAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

#Region " Show Screen "

    Public Overrides Sub ShowScreen()

      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed so that resetting the cache items and clearing the grid does not
      ' fire the filter and grid handlers.
      WinForms.Settings.WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      WinForms.Settings.WFSV.IsSuppressEvents = False

      ' IsInitialised is still False during this call, so Refresh reloads the filters and can
      ' honour the spawn's visible filter value.
      Refresh()

      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' Always refresh Filters when IsDirty when not coming from the Grid_ButtonClick Event
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          ' Runs on the first refresh, when the binder is dirty, or when the filter panel data no
          ' longer matches Fields.
          _dataBinder.RefreshMainFilters()
        End If

        ' Check Main Filter
        If Not _dataBinder.Filters_IsValid Then
          ' Invalid filters hide the content and return to the default tab, whatever
          ' IsFilterButtonClicked says.
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else

          ' For example, a first refresh spawned with a visible filter value forces the content on
          ' even if the flag was set False earlier.
          If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True

          ' Handle filter Panel Visibility
          IsContentShowing = IsFilterButtonClicked

        End If

        SetContentPanelVisibility(IsContentShowing)

        ' Process just the current visible tab on a refresh
        Select Case Fields.Tabs.SelectedTab
          ' Only the Grid tab has refresh work; any other selected tab name falls through with
          ' nothing done.
          Case "Grid"
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            ' If the grid refresh set the abort flag, state, focus and filter panel updates are
            ' skipped and Finally raises the error.
            If IsAbortAndClose Then Exit Sub
        End Select

        ' Keep the top of the filter list in view
        ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        _businessLogic.RefreshState()

        SelectInitialControl()

        ' The main form's menu items are refreshed only when APSV.IsRefreshMenuCount is set.
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' The filter panel collapses only when content is showing and the auto-collapse setting is
        ' on; every other case expands it.
        If IsContentShowing AndAlso WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Unlike Initialise, the critical error is raised here only when IsNotValidation is also
        ' true.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Relies on _view having been created by Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

    End Function

#End Region

#Region " User Key Presses "

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

      ' Guards against calls made before Initialise has built Fields.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()

      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

    End Sub

#End Region

#Region "GetNextControl "
    ''' <summary>
    ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is False.
    ''' currentIndex counts steps, so with limit 50 the 51st step returns Nothing; a Nothing from
    ''' the panel, meaning no further control, is returned as is.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      Else
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
          Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
          Return nextControl
        End If
      End If
    End Function
#End Region

#Region " SelectNextControl "
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      'Note: The Final three parameters, as "True, False and True" are the actual default values. 
      'We don't want the last GotFocus control to be used as this can leave a collapsible panel open, 
      'and can skip specific controls without any reason for doing so. 
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
#End Region

#Region " SelectInitialControl "

    Public Overrides Sub SelectInitialControl()

      ' InitialControl comes from the base configuration; when it is unset, focus goes to the
      ' first filter instead.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If

    End Sub

#End Region

#Region " SelectFirstFilter(s) "

    '************************************************************************************
    '  Select the first FILTER control as the active control
    '************************************************************************************
    Friend Sub SelectFirstFilter()

      ' Starting from the collapse button, selects the next tab-stop control inside the expanded
      ' filter panel, wrapping if needed.
      CType(ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

#End Region

#Region " SetVisibilityOf..."

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Fields

        ' The content panel is fetched from the main form's dock here, not through Screen; if it
        ' is missing, neither visibility nor the collapse button permission changes.
        Dim contentPanel As LayoutPanel = WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
        If contentPanel IsNot Nothing Then

          contentPanel.Visible = isVisible

          ' Apply Permissions
          If isVisible Then
            ' The collapse button is read-write only while content is visible and denied while it
            ' is hidden.
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadWrite
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.AccessDenied
          End If

        End If

      End With

    End Sub

#End Region

  End Class

#Region " State "

  ''' <summary>
  ''' Immutable value holding one flag, set only through the constructor.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean
    Public Sub New(ByVal HasNoGridData As Boolean)
      _HasNoGridData = HasNoGridData
    End Sub

  End Structure

#End Region

#Region " Class: Controller "

  ''' <summary>
  ''' Only its constructor does work: it subscribes BusinessLogic handlers to Fields events and
  ''' keeps no reference, so creating it twice would attach every handler twice.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)

      With config

        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

        'Grid
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

        'Filter Panel
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click

        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        ' Each filter control gets a change handler and routes the Enter key to
        ' FilterButton_Click, so pressing Enter in a filter acts like the Filter button.
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ForeignAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignAssetStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ForeignAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
        ' The selector's separate button control has its own click handler, apart from the
        ' selector's text and Enter handlers.
        AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
        AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
        AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With

    End Sub

  End Class

#End Region


End Namespace
