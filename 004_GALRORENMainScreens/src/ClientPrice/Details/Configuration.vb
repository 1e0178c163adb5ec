' Builds and runs a client price details screen: Configuration creates its Fields, DataBinder,
' BusinessLogic, Controller and View once, each given the Configuration, after a screen-level
' permission check. ShowScreen clears the cached screen, filter and grid data with events
' suppressed, then calls Refresh. Refresh reloads controls and filters when needed, decides
' whether the content panel shows, refreshes the grid on the Main tab, and collapses or expands
' the filter panel. Controller does nothing but attach control events to BusinessLogic handlers.
' State is an immutable set of four flags. Errors in Initialise and Refresh go through
' SetAbortAndClose and then MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Grids
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Security

Namespace ClientPrice.Details

#Region "Configuration"

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Properties"

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  ''' <summary>
  ''' Starts True. When the filters are valid, Refresh copies this into IsContentShowing, so the
  ''' grid content shows unless something sets this False.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean = True
  Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Public Methods"

  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    ' The cast sits before the Try, so a spawn object of another type throws here instead of going
    ' through SetAbortAndClose.
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
    ' Resetting this flag makes the next Refresh reload controls and main filters unconditionally.
    IsInitialised = False

    Call ClearAbortAndClose()

    ScreenName = "ClientPrice.Details"
    ScreenTitle = "Client Price Updates"

    ' Check Screen Level Security
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Prices", False) = PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Prices"), "You do not have permission to access to this screen", "Initialise")
      Exit Sub
    End If

    Try

      ' Controller's constructor reads config.Fields and config.BusinessLogic to attach handlers,
      ' so both must exist before it. The null checks let a repeated Initialise reuse existing
      ' instances instead of creating a new Controller.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()

    Catch ex1 As ScreenDataException
      SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
    Catch ex2 As Exception
      SetAbortAndClose(ex2)
    Finally

      ' Finally runs on both catch paths. ClearAbortAndClose ran earlier, so IsAbortAndClose
      ' reflects only failures from this call.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()

    With Fields
      .MainTab.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .InvoiceLineTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SmartMeterGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .HazardGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()

    ' Events stay suppressed while every cache item is cleared and the grid is emptied, so change
    ' handlers on the combo boxes and grid do not fire mid-reset.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing

    Grid_DATA.CacheItem = Nothing

    ' Clear Grid
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False from Initialise, so this Refresh takes both reload branches.
    ' Setting it True afterwards means later refreshes reload only when dirty or when the data is
    ' no longer valid.
    Me.Refresh()
    DataBinder.SetControlInitialValues()
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      Fields.Tabs.SuspendDrawing()

      ' Controls reload on the first refresh, after edits, or when SCREENDATA reports its data
      ' invalid. The filter check below follows the same rule using the current Fields.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

        _dataBinder.RefreshControls()

      End If

      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then

        _dataBinder.RefreshMainFilters()

      End If

      ' Load Filters and set Invoice Line Type Filter combobox selected value
      If Not _dataBinder.Filters_IsValid() Then

        ' Invalid filters always hide the content and return to the default tab, whatever
        ' IsFilterButtonClicked holds.
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)

      Else

        ' On the first refresh, a spawn call carrying a visible filter value forces the content to
        ' show even if IsFilterButtonClicked had been set False.
        If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True

        IsContentShowing = IsFilterButtonClicked

      End If

      SetContentPanelVisibility(IsContentShowing)

      Dim selectedTab As String = Fields.Tabs.SelectedTab

      ' Only the "Main" tab has a case. Any other selected tab skips the grid refresh and the
      ' permission refresh.
      Select Case selectedTab
        Case "Main"

          If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
          ' RefreshGrids_MainTab may record an abort. Exiting here skips the rest, including
          ' ResumeDrawing, but Finally still reports the critical error.
          If IsAbortAndClose Then Exit Sub

          _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Init, Nothing)

      End Select

      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      _businessLogic.RefreshState()

      SelectInitialControl()

      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      ' Collapse happens only when content is showing and the auto-collapse setting is on.
      ' Otherwise the filter panel is expanded.
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()


    Catch ex1 As ScreenDataException
      SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
    Catch ex2 As Exception
      SetAbortAndClose(ex2)
    Finally
      ' Only when IsNotValidation holds: the dirty flag is cleared and permissions are reset to
      ' Init before the critical error is raised.
      If IsAbortAndClose AndAlso IsNotValidation Then
        DataBinder.IsDirty = False
        BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Init, Nothing)
        MainForm.ScreenCriticalError(Me)
      End If


    End Try

  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

    _businessLogic.KeyDown(key)

  End Sub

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

  Public Overrides Sub SelectInitialControl()

    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstFilter()
    End If

  End Sub

#End Region

#Region "Friend Methods"

  ''' <summary>
  ''' Walks the tab order and recursively skips controls whose TabStop is False. currentIndex counts
  ''' steps: with the defaults the first call makes it 1, and the 51st call sees 51 &gt; 50 and
  ''' returns Nothing. A cycle of non-tab-stop controls therefore ends instead of recursing forever.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

    currentIndex += 1

    If currentIndex > limit Then
      Return Nothing
    End If

    Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
    If (nextControl IsNot Nothing) AndAlso (Not nextControl.TabStop) Then

      Return GetNextControl(nextControl, isForward, currentIndex, limit)

    End If

    Return nextControl

  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

    ' Screen is typed Object, so this call binds at run time to the content panel. The flags ask
    ' for forward or back, tab stops only, nested children included, and wrap at the end.
    Screen.SelectNextControl(currentControl, isForward, True, True, True)

  End Sub

  Friend Sub SelectFirstFilter()

    ' The search starts after the collapse button and wraps, so the first tab-stop control
    ' following that button in the expanded filter panel receives focus.
    CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

  End Sub

  ''' <summary>
  ''' The collapse button is denied while the content is hidden, so the filter panel cannot be
  ''' collapsed when nothing is showing beneath it. If the content panel is not found, nothing
  ''' changes.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

    With Fields

      Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

      If layoutPanel IsNot Nothing Then

        layoutPanel.Visible = isVisible

        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.DefaultAccess
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        End If

      End If

    End With

  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Typed Object, so members used through it, such as GetNextControl and ActiveControl, are
  ''' resolved at run time.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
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

  Friend ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' Matches the active control by its Name string, not by reference to a Fields control.
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

End Class

#End Region

#Region "State"

''' <summary>
''' IsCostPlus and IsNotCostPlus are stored independently from the constructor arguments; neither is
''' derived from the other.
''' </summary>
Public Structure State

#Region "Public Constructors"

  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsCostPlus As Boolean, ByVal IsNotCostPlus As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.IsCostPlus = IsCostPlus
    Me.IsNotCostPlus = IsNotCostPlus
  End Sub

#End Region

#Region "Properties"

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property IsCostPlus As Boolean
  Public ReadOnly Property IsNotCostPlus As Boolean

#End Region

End Structure

#End Region

#Region "Controller"

Public Class Controller

#Region "Public Constructors"

  ''' <summary>
  ''' Runs inside Initialise after Fields and BusinessLogic are set. Each AddHandler binds to the
  ''' BusinessLogic instance that exists at this moment.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)

    With config

      ' Button Events
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick


      ' Grid Events
      AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
      AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
      AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick


      'Filter Events
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      ' Client ID Filter Events
      AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
      ' Pressing Enter in any filter combo box runs the same handler as the Filter button.
      AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' InvoiceLineType Filter Events
      AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceLineTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' AssetType Filter Events
      AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' SmartMeterGroup Filter Events
      AddHandler .Fields.SmartMeterGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SmartMeterGroupIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.SmartMeterGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' HazardGroup Filter Events
      AddHandler .Fields.HazardGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HazardGroupIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.HazardGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' AssetModel Filter Events
      AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

    End With

  End Sub

#End Region

End Class

#End Region

End Namespace
