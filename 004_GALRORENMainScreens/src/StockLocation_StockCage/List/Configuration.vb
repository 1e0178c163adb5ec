' Runs the stock cage list screen: it checks access, builds the screen's helper objects, and
' decides when the filter panel, content panel and grid are shown. Initialise must run first. It
' passes this configuration to each helper it creates, then initialises the custom methods,
' selects the default tab and initialises the view. ShowScreen clears cached filter selections and
' the grid with events suppressed, then calls Refresh before marking the screen initialised.
' Refresh uses the filter validity, the spawn parameters and IsFilterButtonClicked to decide
' whether content is shown. The State structure carries two read-only flags.
Option Explicit On
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace StockLocation_StockCage.List
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Vars "

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
  ''' <summary>
  ''' Once the filters are valid, Refresh shows content only while this flag is True. Refresh sets
  ''' it itself only when the spawn call carries a visible filter value.
  ''' </summary>
  Private _IsFilterButtonClicked As Boolean = False

  Private _SpawnParameters As SpawnParameters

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

  Public Property SpawnParameters As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(value As SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property

#End Region

#Region " Internal Properties "

  Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

  Friend Property CustomMethodResult() As GALROREN.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(ByVal value As GALROREN.Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property

  ''' <summary>
  ''' Looks up the content panel by id on every access. IsCancelButtonActive and GetNextControl work
  ''' against this panel.
  ''' </summary>
  Friend ReadOnly Property Screen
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
      Return CType(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' True only when the focused control inside the content panel is named "CancelButton".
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

#End Region

#Region " Public Methods "

  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    ' CType on a reference type throws InvalidCastException if the argument is not a
    ' SpawnParameters.
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

    ' Clearing this makes the next Refresh treat the screen as fresh: it resets super filter
    ' values and reloads the main filters.
    Me.IsInitialised = False

    ' Clears any earlier abort state, so the Finally block reacts only to what happens during this
    ' run.
    ClearAbortAndClose()

    Me.ScreenName = "StockLocation_StockCage.List"
    Me.ScreenTitle = "Stock Cages"

    ' The permission check runs before any helper is created; on denial, initialisation stops
    ' here.
    If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Stock Cages") = PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stock Cages"), "You do not have permission to access to this screen", "Initialise")
      Exit Sub
    End If

    Try
      ' Each helper is created only when missing, so a repeated Initialise reuses the existing
      ' instances.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      _customMethods.Initialise()

      Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()

    Catch sde As ScreenDataException

      ' A ScreenDataException carries parameter text and a user-facing message, which are passed
      ' on; other exceptions are recorded without them.
      SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

    Catch ex As Exception

      SetAbortAndClose(ex)

    Finally

      ' The critical error is raised whenever the abort flag is set, whether it was set by a catch
      ' above or inside a helper call.
      If IsAbortAndClose() Then
        MainForm.ScreenCriticalError(Me)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Each listed button, tab and filter control applies its own configured permission type.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()

    With Fields

      .AddStockLocation_StockCageButton.ControlPermissions.ApplyPermissionType()

      .ExportReportButton.ControlPermissions.ApplyPermissionType()

      .AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()

      .AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()


      .GridTab.ControlPermissions.ApplyPermissionType()

      .FilterStockLocationStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()

      .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()

      .IsInternalFilterCheckBox.ControlPermissions.ApplyPermissionType()

      .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockCageOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockCageReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockCageServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .IsStockCageForeignAssetFilterCheckBox.ControlPermissions.ApplyPermissionType()

      .IsStockCageRepatriationFilterCheckBox.ControlPermissions.ApplyPermissionType()

      .StockCageAssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockCageModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockCageAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .StockCageFailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .AddedDateFilterDatePicker.ControlPermissions.ApplyPermissionType()

      .LastNonAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()

      .LastNonAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

      .LastAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()

      .LastAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

      .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

  Public Overrides Sub ShowScreen()

    ' Drawing is resumed at the end of Refresh, which this method calls.
    Fields.Tabs.SuspendDrawing()

    ' Events stay suppressed while cached filter items and the grid are cleared, and are
    ' re-enabled before Refresh so its changes raise events normally.
    WFSV.IsSuppressEvents = True

    ' The cached selection of every filter combo box is dropped, so no earlier selection carries
    ' into this showing.
    FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockCageReturnReasonID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockCageAssetStatusID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.StockCageFailureCategoryID_CACHEITEM = Nothing

    'Clear the grid

    Grid_DATA.CacheItem = Nothing

    Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False

    Refresh()

    ' This is set only after Refresh, so the first Refresh runs its not-initialised branches.
    Me.IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      Fields.Tabs.SuspendDrawing()

      ' Set defaults BEFORE Data Binder RefreshMainFilters
      If Not Me.IsInitialised Then
        BusinessLogic.ResetSuperFilterValues()
      End If

      ' The main filters are reloaded on the first showing, when the binder is dirty, or when the
      ' stored filter panel data is no longer valid for the fields.
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
        _dataBinder.RefreshMainFilters()
      End If

      ' Example: on a first showing with no spawn call value, content is hidden and the default
      ' tab is selected. Otherwise, a spawn value with a visible filter marks the filter button as
      ' clicked, and content visibility follows that flag.
      If Not _dataBinder.Filters_IsValid() OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then

        Me.IsContentShowing = False

        Fields.Tabs.SelectDefaultTab(False)

      Else

        If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True

        Me.IsContentShowing = Me.IsFilterButtonClicked

      End If

      SetContentPanelVisibility(Me.IsContentShowing)

      ' Only the grid tab is handled, and its grid is reloaded only while content is showing. If
      ' the reload aborts, the method exits before the scrollbars and state are refreshed; the
      ' Finally block still runs.
      Select Case Fields.Tabs.SelectedTab

        Case TAB_GRID
          If Me.IsContentShowing Then
            BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          End If
          If Me.IsAbortAndClose Then Exit Sub
      End Select

      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

      BusinessLogic.RefreshState()

      SelectInitialControl()

      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      ' The filter panel collapses only when content is showing and the auto-collapse setting is
      ' on; otherwise it is expanded.
      If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()

    Catch sde As ScreenDataException

      SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

    Catch ex As Exception

      SetAbortAndClose(ex)

    Finally

      ' Unlike Initialise, an abort here is reported as critical only when the screen is not in
      ' validation.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If

    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

    Return _view.CreateScreen()

  End Function

  ''' <summary>
  ''' Delegates to the business logic, so Initialise must already have created it.
  ''' </summary>
  Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

    _businessLogic.KeyDown(key)

  End Sub

  Public Overrides Sub SelectNext()

    ' With these guards, navigation calls made before Fields exists do nothing.
    If (Not Fields Is Nothing) AndAlso (Not Fields.Tabs Is Nothing) Then
      Fields.Tabs.SelectNext()
    End If

  End Sub

  Public Overrides Sub SelectPrevious()

    If (Not Fields Is Nothing) AndAlso (Not Fields.Tabs Is Nothing) Then
      Fields.Tabs.SelectPrevious()
    End If

  End Sub

  Public Overrides Sub SelectInitialControl()

    ' Falls back to the first filter control when no initial control has been set.
    If Not Me.InitialControl Is Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      SelectFirstFilter()
    End If

  End Sub

  ''' <summary>
  ''' Walks recursively past controls that are not tab stops. currentIndex counts steps against
  ''' limit: with the defaults, a run of 50 non-tab-stop controls leads to a 51st call, which raises
  ''' the count to 51 and returns Nothing. Nothing is also returned when the panel has no next
  ''' control.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

    currentIndex += 1

    If currentIndex > limit Then Return Nothing

    Dim nextControl As Control

    nextControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
      'continue getting the next control until the end is reached, or a control that can be tabbed to is found.
      Return GetNextControl(nextControl, isForward, currentIndex, limit)
    Else
      Return nextControl
    End If

  End Function

  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)

    ' Call the base-class implementation (as selecting the next control is not implemented in RalnoRo)

    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub

  ''' <summary>
  ''' Starts from the collapse button inside the expanded filter panel and selects the next tab-stop
  ''' control after it, wrapping if needed.
  ''' </summary>
  Friend Sub SelectFirstFilter()

    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(ctl:=Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub

  ''' <summary>
  ''' If the content panel is not found in the main form dock, nothing changes, including the
  ''' collapse button's permission.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

    With Fields

      Dim panel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

      If Not panel Is Nothing Then

        panel.Visible = isVisible

        If isVisible Then
          ' The collapse button is fully usable only while content is visible; when content is
          ' hidden it is denied.
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        End If

      End If

    End With

  End Sub

#End Region

End Class

''' <summary>
''' An immutable pair of flags that can be set only through the constructor; a default instance has
''' both flags False.
''' </summary>
Public Structure State

#Region " Private Vars "

  Private _HasNoGridData As Boolean
  Private _HasNoLocationIDFilter As Boolean


#End Region

#Region " Public Properties "

  Public ReadOnly Property HasNoGridData As Boolean
    Get
      Return _HasNoGridData
    End Get
  End Property

  Public ReadOnly Property HasNoLocationIDFilter As Boolean
    Get
      Return _HasNoLocationIDFilter
    End Get
  End Property

#End Region

  Public Sub New(ByVal HasNoGridData As Boolean, ByVal HasNoLocationIDFilter As Boolean)

    ' Calling Me.New() zero-initialises the fields before the two values are assigned.
    Me.New()

    _HasNoGridData = HasNoGridData
    _HasNoLocationIDFilter = HasNoLocationIDFilter

  End Sub

End Structure

End Namespace
