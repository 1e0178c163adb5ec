' Sets up and runs the "Undo Dispatch Approval" details screen. Initialise creates the fields,
' custom methods, data binder, business logic, controller and view, and passes each of them this
' configuration. ShowScreen and Refresh then use those objects, so Initialise must run first.
' Refresh decides whether the content panel is visible from filter validity, spawn parameters and
' the filter-button flag, then refreshes the selected tab's grid and permissions. Failures are
' recorded through SetAbortAndClose and reported with the main form's ScreenCriticalError. State
' is a structure of nine read-only flags, fixed once in its constructor.
#Region " Imports "
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
#End Region

Namespace SalesOrderLine_UndoDispatchApproval.Details

  Public Class Configuration
    Inherits Base.Configuration

#Region " Member Variables "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Refresh copies this flag into IsContentShowing when the filters are valid. It is also set to
    ''' True there when the spawn parameters carry a visible filter value.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = False
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As Structures.ICustomMethodResult
#End Region

#Region " Public Properties "

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal Value As SpawnParameters)
        _SpawnParameters = Value
      End Set
    End Property

#End Region

#Region  " Internal Properties"

    Friend Property CustomMethodResult As Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As Structures.ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so it returns Object and the calls made on it in this class are
    ''' late bound.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    ''' <summary>
    ''' Shadows the base Fields and returns _fields, which is inherited because it is not declared
    ''' here. It stays Nothing until Initialise creates it.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the content panel's focused control is named exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
      IsFilterButtonClicked = False
    End Sub

#End Region

#Region " Public Properties "

    Public Property IsFilterButtonClicked As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Stores the spawn parameters and clears the initialised and abort states before checking the
    ''' "Dispatch Approval" permission. When access is denied, AccessDenied is called and no
    ''' collaborators are created. Each collaborator is created only if it is still Nothing, so
    ''' calling Initialise again reuses the existing instances.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      IsInitialised = False

      ClearAbortAndClose()

      ScreenName = "SalesOrderLine_UndoDispatchApproval.Details"
      ScreenTitle = "Undo Dispatch Approval"

      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Approval") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Approval"), "You do not have permission to access to this screen")
      Else
        Try
          If _fields Is Nothing Then _fields = New Fields(Me)
          If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
          If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
          If _businessLogic Is Nothing Then _BusinessLogic = New BusinessLogic(Me)
          If _controller Is Nothing Then _controller = New Controller(Me)
          If _view Is Nothing Then _view = New View(Me)
          ' Custom methods and the view are initialised only after all six objects exist, since
          ' each of them was given this configuration.
          _customMethods.Initialise()
          Fields.Tabs.SelectDefaultTab(True)
          _view.Initialise()
        Catch ex As Structures.ScreenDataException
          SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          SetAbortAndClose(ex)
        Finally
          If IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(Me)
          End If
        End Try
      End If

    End Sub

    ''' <summary>
    ''' Applies the stored permission type of each listed button, tab and filter control.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .EditDispatchOrderButton.ControlPermissions.ApplyPermissionType()
        .EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()
        .EditUndoDispatchApprovalImportButton.ControlPermissions.ApplyPermissionType()
        .SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ControlPermissions.ApplyPermissionType()
        .SalesOrderLine_UndoDispatchApprovalTab.ControlPermissions.ApplyPermissionType()
        .SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .DispatchApprovedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .DispatchApprovedDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .RepatAssetDecisionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .IsInStorageFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsNotInStorageFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Events are suppressed while the cached screen, filter and grid data are cleared, so clearing
    ''' them fires no handlers. Refresh then runs with IsInitialised still False from Initialise,
    ''' which forces a full rebind of the controls and filters. Only after that is the screen marked
    ''' initialised.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()

      Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.DispatchApprovedByUID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM = Nothing

      SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing
      Fields.SalesOrderLine_UndoDispatchApprovalGrid.Clear()
      Settings.WFSV.IsSuppressEvents = False

      Refresh()

      ' The save button's caption is set after Refresh, so the label stays "Undo Approval"
      ' whatever the refresh did.
      Fields.SalesOrderLine_UndoDispatchApprovalSaveButton.Caption = "Undo Approval"

      ' Initial control values are set once, after the first refresh and before IsInitialised
      ' becomes True.
      DataBinder.SetControlInitialValues()
      MyBase.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()
        ' Controls are rebound when the screen is not yet initialised, when the binder is dirty,
        ' or when the cached screen data is no longer valid. On the first call from ShowScreen,
        ' IsInitialised is False, so both this rebind and the filter rebind run.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Content is hidden when the filters are invalid, or on first load when no spawn value was
        ' given. Otherwise it shows only once the filter button has been clicked. For example,
        ' opening with valid filters and a spawn value that carries a visible filter sets
        ' IsFilterButtonClicked to True, so the content shows without a click.
        If Not _DataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
          IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        ' Only the one tab is handled. Its grid is refreshed only while content is visible, but
        ' its permissions are refreshed either way.
        Select Case Fields.Tabs.SelectedTab
          Case "SalesOrderLine_UndoDispatchApproval"
            If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLine_UndoDispatchApprovalTab(Nothing, Nothing)
            ' Leaving here still runs the Finally block, so drawing is resumed and the abort is
            ' reported.
            If IsAbortAndClose Then Exit Sub
            _businessLogic.SalesOrderLine_UndoDispatchApproval_RefreshControlPermissions(UserInteractionType.Refresh)
        End Select

        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
        _BusinessLogic.RefreshState()
        SelectInitialControl()
        If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
        ' The filter panel collapses only when content is showing and auto-collapse is enabled;
        ' otherwise it is expanded.
        If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing) Else RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
      Catch ex As Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        Fields.Tabs.ResumeDrawing()
        ' On an abort outside validation, the dirty flag is cleared and the permissions are
        ' reapplied before the critical error is raised.
        If IsAbortAndClose AndAlso IsNotValidation Then
          DataBinder.IsDirty = False
          BusinessLogic.SalesOrderLine_UndoDispatchApproval_RefreshControlPermissions(UserInteractionType.Refresh)
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _BusinessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

    Public Overrides Sub SelectInitialControl()
      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

#End Region

#Region " Friend Methods "

    ''' <summary>
    ''' Walks tab order recursively and skips controls whose TabStop is False. currentIndex counts
    ''' the steps; once it exceeds limit the search stops and returns Nothing. With the default
    ''' limit of 50, at most 50 lookups are made. A Nothing from the underlying lookup is returned
    ''' as is.
    ''' </summary>
    Friend Overloads Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      Else
        Dim _nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If Not _nextControl Is Nothing AndAlso Not _nextControl.TabStop Then Return GetNextControl(_nextControl, isForward, currentIndex, limit) Else Return _nextControl
      End If
    End Function

    ''' <summary>
    ''' Moves focus in the content panel among tab stops only, including nested children, and wraps
    ''' at the end.
    ''' </summary>
    Friend Overloads Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Focuses the first tab stop after the collapse button in the expanded filter panel, wrapping
    ''' if needed.
    ''' </summary>
    Friend Sub SelectFirstFilter()
      MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' The collapse button is allowed only while the content panel is visible and denied while it
    ''' is hidden. If the panel is not found in the dock, neither visibility nor the button
    ''' permission changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
        Dim _panel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        If Not _panel Is Nothing Then
          _panel.Visible = isVisible
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.All
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' An immutable set of nine flags; every value is fixed when the structure is built.
  ''' </summary>
  Public Structure State

#Region " Properties "

    Public ReadOnly Property Add() As Boolean
    Public ReadOnly Property Edit() As Boolean
    Public ReadOnly Property HasNoLocationIDFilter() As Boolean
    Public ReadOnly Property HasNoSalesOrderLine_UndoDispatchApprovalGridData() As Boolean
    Public ReadOnly Property HasNoUndoDispatchApprovalImport() As Boolean
    Public ReadOnly Property HasUndoDispatchApprovalImport() As Boolean
    Public ReadOnly Property IsMaxRows() As Boolean
    Public ReadOnly Property IsNotMixedRepatStockCage() As Boolean
    Public ReadOnly Property IsSingleAndDispatched() As Boolean

#End Region

#Region " Constructors "

    Public Sub New(
                                          ByVal Add As Boolean,
                                          ByVal Edit As Boolean, ByVal HasNoLocationIDFilter As Boolean,
                   ByVal HasNoSalesOrderLine_UndoDispatchApprovalGridData As Boolean,
                   ByVal HasNoUndoDispatchApprovalImport As Boolean, ByVal HasUndoDispatchApprovalImport As Boolean,
                   ByVal IsMaxRows As Boolean, ByVal IsNotMixedRepatStockCage As Boolean, ByVal IsSingleAndDispatched As Boolean)

      ' Each assignment sets the backing field of a read-only auto-property; the constructor is
      ' the only place these can be set.
      Me._Add = Add
      Me._Edit = Edit
      Me._HasNoLocationIDFilter = HasNoLocationIDFilter
      Me._HasNoSalesOrderLine_UndoDispatchApprovalGridData = HasNoSalesOrderLine_UndoDispatchApprovalGridData
      Me._HasNoUndoDispatchApprovalImport = HasNoUndoDispatchApprovalImport
      Me._HasUndoDispatchApprovalImport = HasUndoDispatchApprovalImport
      Me._IsMaxRows = IsMaxRows
      Me._IsNotMixedRepatStockCage = IsNotMixedRepatStockCage
      Me._IsSingleAndDispatched = IsSingleAndDispatched
    End Sub

#End Region

  End Structure

End Namespace
