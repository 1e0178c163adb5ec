' Coordinates the Asset Movements list screen, with the base class's permission, abort and panel
' machinery underneath. Initialise checks the Dispatch permission, creates the helper objects
' around this instance and sets up the view. ShowScreen then clears every cached filter selection
' and the grid, runs Refresh and only afterwards marks the screen initialised, so that first
' Refresh behaves as a first load. Refresh reloads filters when needed, decides whether the
' content panel is shown, refreshes the grid tab and updates focus, menus and the filter panel.
' Errors in Initialise and Refresh pass through SetAbortAndClose and are reported via
' MainForm.ScreenCriticalError. State is a read-only set of flags fixed at construction.
Option Explicit On
Option Infer Off
Option Strict Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Movement.List

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  ''' <summary>
  ''' Helper objects created once in Initialise and handed this Configuration; the Friend properties
  ''' at the end expose some of them to each other.
  ''' </summary>
  Private _view              As View
  Private _dataBinder        As DataBinder
  Private _businessLogic     As BusinessLogic
  Private _controller        As Controller
  Private _customMethods     As CustomMethods

  ''' <summary>
  ''' Refresh shows content only while this is True on a valid filter; nothing in this class sets it
  ''' back to False.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean = False
  Public Property SpawnParameters       As SpawnParameters
  Friend Property CustomMethodResult    As ICustomMethodResult

#Region "Initialisation"

  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' CType runs before the Try, so parameters of another type raise InvalidCastException here
    ' rather than going through SetAbortAndClose.
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

    ' Clearing the flags first means the Finally block only reacts to failures raised during this
    ' call.
    IsInitialised = False
    ClearAbortAndClose()
    ScreenName = "Movement.List"
    ScreenTitle = "Asset Movements"

    ' When Dispatch access is denied, none of the helpers are created and the view is not
    ' initialised.
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied($"User has Access Denied permission for Dispatch Security Group", "You do not have permission to access to this screen")

    Else
      Try

        ' Each helper is created only when absent, so a repeated Initialise keeps the existing
        ' instances.
        If _Fields Is Nothing Then _Fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' Custom methods are initialised before the default tab is chosen and before the view is
        ' initialised.
        _customMethods.Initialise()

        Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch sdExp As ScreenDataException
        SetAbortAndClose(sdExp, sdExp.Message, sdExp.ParameterText, sdExp.UserErrorMessage)

      Catch exp As Exception
        SetAbortAndClose(exp)

      Finally
        ' Runs whether or not an exception occurred, but only escalates when one of the catches
        ' set the abort flag.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

      End Try

    End If

  End Sub

  ''' <summary>
  ''' Applies each filter, grid and export control's permission type; a new filter control needs its
  ''' own line here.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .ExportMovementReportButton.ControlPermissions.ApplyPermissionType
      .GridTab.ControlPermissions.ApplyPermissionType
      .FromLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .MovementTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .CompositeOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .DispatchOrderIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .ChargeableDispatchOrderIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .FilterFromStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType
      .FilterToStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType
      .AddedFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType
      .AddedToDateFilterDatePicker.ControlPermissions.ApplyPermissionType
      .ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType
      .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType
      .AddedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType
    End With

  End Sub

  Public Overrides Sub ShowScreen()
    ' Drawing is suspended here and resumed at the end of Refresh, which this method calls.
    Fields.Tabs.SuspendDrawing

    ' Events are suppressed while the cached filter items and grid are cleared, so handlers that
    ' check this flag skip these resets.
    WFSV.IsSuppressEvents = True
    FILTER_PANEL_DATA.FromLocationID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.MovementTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ChargeableDispatchOrderID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AddedByUID_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear

    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so Refresh resets super filter values and reloads the
    ' main filters before it becomes True.
    Refresh()
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try
      Fields.Tabs.SuspendDrawing

      ' Only on the first load after ShowScreen are the super filter values reset.
      If Not IsInitialised Then
        BusinessLogic.ResetSuperFilterValues
      End If

      'if we have linked from somewhere else as such we need to refresh, otehrwise unnecessary
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
        _dataBinder.RefreshMainFilters
      End If

      'Hide bottom panel controls if filter is not valid
      If Not _dataBinder.Filters_IsValid OrElse ((Not SpawnParameters.HasSpawnCallValue) AndAlso Not IsInitialised) Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)

      Else
        ' A spawn call carrying a visible filter value acts like a filter button click, so the
        ' content shows without the user pressing it.
        If SpawnParameters.HasVisibleFilterSpawnCallValue Then
          IsFilterButtonClicked = True
        End If

        IsContentShowing = IsFilterButtonClicked 
      End If

      SetContentPanelVisibility(IsContentShowing)

      ' The grid is refreshed only when the Grid tab is selected and content is showing; other
      ' tabs do nothing here.
      Select Case Fields.Tabs.SelectedTab
        Case "Grid"
          If IsContentShowing Then _businessLogic.RefreshGrids_GridTab()
          ' Exit Try skips the scroll reset, state refresh, focus, menu and drawing steps; the
          ' Finally block still runs.
          If IsAbortAndClose Then Exit Try
        Case Else

      End Select

      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

      _businessLogic.RefreshState

      SelectInitialControl

      If APSV.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems
      End If

      ' The filter panel collapses only when content is showing and auto-collapse is on; otherwise
      ' it is expanded.
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing

    Catch sdExp As ScreenDataException
      SetAbortAndClose(sdExp, sdExp.Message, sdExp.ParameterText, sdExp.UserErrorMessage)

    Catch exp As Exception
      SetAbortAndClose(exp)

    Finally
      ' Unlike Initialise, a critical error is raised here only when IsNotValidation is also True.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

#End Region

#Region "General Methods"

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
      Fields.Tabs.SelectNext
    End If
  End Sub

  Public Overrides Sub SelectPrevious()
    If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
      Fields.Tabs.SelectPrevious
    End If
  End Sub

  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstFilter
    End If
  End Sub

  ''' <summary>
  ''' Recursively skips controls without TabStop, such as panels. currentIndex counts calls: the
  ''' first call makes it 1, and with the default limit of 50 the 51st call returns Nothing, so at
  ''' most 50 lookups are made. Nothing is also returned when there is no next control in that
  ''' direction.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    Dim nextControl As Control

    'This is an infinate loop in the control tree, exit stage left
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    ' Screen is typed Object, so with Option Strict Off this call is resolved at run time on the
    ' content panel.
    nextControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    'if tab stop is set to false this is most likely a panel, so we need to get the next control
    If nextControl IsNot Nothing Then
      If Not nextControl.TabStop Then
        Return GetNextControl(currentControl:= nextControl, isForward:=isForward, currentIndex:= currentIndex, limit:= limit)

      Else
        Return nextControl
      End If

    End If

    Return Nothing

  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' Tab-stop controls only, nested containers included, wrapping to the start when the end is
    ' reached.
    Screen.SelectNextControl(ctl:= currentControl, forward:=isForward, tabStopOnly:= True, nested:= True, wrap:= True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starting from the collapse button, focus moves to the next tab-stop control after it in the
    ' expanded filter panel.
    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(ctl:= Fields.FilterPanelCollapseButton, forward:= True, tabStopOnly:= True, nested:= True, wrap:= True)
  End Sub

  ''' <summary>
  ''' The collapse button is enabled only while the content panel is visible; if the content panel
  ''' is not found, neither is changed.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Fields
      Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

      If contentPanel IsNot Nothing Then
        contentPanel.Visible = isVisible

        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
      End If
    End With

  End Sub

#End Region

#Region "Custom Methods"

  ''' <summary>
  ''' Looks the content panel up through the screen window on every access rather than caching it.
  ''' </summary>
  Friend Overloads ReadOnly Property Screen As Object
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

  Friend Overloads ReadOnly Property Fields As Fields
    Get
       Return CType(_Fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' Compares the Name of the content panel's active control with "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region

End Class

''' <summary>
''' Read-only flags, fixed by the constructor, describing the grid's emptiness and three
''' workflow-type filter combinations that lack a matching client or contract value.
''' </summary>
Public Structure State

  Sub New(ByVal HasNoGridData As Boolean, ByVal WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean, ByVal WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean, ByVal WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean)

    Me.HasNoGridData = HasNoGridData
    Me.WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract = WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract
    Me.WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient = WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient
    Me.WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient = WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient

  End Sub

  Public ReadOnly Property HasNoGridData As Boolean
  Public ReadOnly Property WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean
  Public ReadOnly Property WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean
  Public ReadOnly Property WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean

End Structure

End Namespace
