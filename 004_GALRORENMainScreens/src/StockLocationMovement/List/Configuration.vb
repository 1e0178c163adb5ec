' Drives the stock item movements list screen. Initialise checks the user's permission and creates
' each screen helper once. Each helper gets this instance, and they are initialised in a fixed
' order. ShowScreen clears the cached filter lookups and the grid, then calls Refresh while
' IsInitialised is still False. Refresh decides whether the content panel shows, based on filter
' validity, spawn parameters and the filter-button flag, and loads the Grid tab only when it
' shows. Failures in Initialise and Refresh go through SetAbortAndClose and are reported to the
' main form as a critical screen error.
Option Explicit On

Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Layout

Namespace StockLocationMovement.List

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Variables "

    ''' <summary>
    ''' These helpers are created only when still Nothing in Initialise, so calling Initialise again
    ''' reuses the same instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Once filters are valid and the screen is initialised, Refresh shows the content panel only
    ''' while this is True.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = False

#End Region

#Region " Properties "

    Public Property IsFilterButtonClicked() As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(ByVal value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As Structures.ICustomMethodResult

    ''' <summary>
    ''' Has no declared type, so it returns Object and calls on it such as ActiveControl,
    ''' GetNextControl and SelectNextControl are late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen()
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As GALROREN.Main.Screens.StockLocationMovement.List.BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As GALROREN.Main.Screens.StockLocationMovement.List.DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    ''' <summary>
    ''' Casts the base class's _fields field, which is Nothing until Initialise creates it.
    ''' </summary>
    Friend ReadOnly Property Fields() As GALROREN.Main.Screens.StockLocationMovement.List.Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As GALROREN.Main.Screens.StockLocationMovement.List.CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Describes the initialisation logic of the screen.
    ''' </summary>
    Public Overrides Sub Initialise(newSpawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' Sits outside the Try, so a spawn-parameter object of another type makes DirectCast throw
      ' InvalidCastException straight to the caller.
      SpawnParameters = DirectCast(newSpawnParameters, SpawnParameters)
      ' Marks the screen as not initialised so the next Refresh takes its first-load path:
      ' resetting super filters and rebuilding the main filters.
      IsInitialised = False

      ' Clears any earlier abort state, so the Finally check below reflects only this run.
      ClearAbortAndClose()

      ScreenName = "StockLocationMovement.List"
      ScreenTitle = "Stock Item Movements"

      ' On denial, Exit Sub returns before the Try, so no helpers are created and the Finally
      ' error report does not run.
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Stock Item Movements", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stock Item Movements"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try
        ' Controller's constructor wires Fields events to BusinessLogic handlers, so both must
        ' exist before Controller is built; the Is Nothing guards mean those handlers are added
        ' only once per configuration.
        If _fields Is Nothing Then
          _fields = New GALROREN.Main.Screens.StockLocationMovement.List.Fields(Me)
        End If

        If _customMethods Is Nothing Then
          _customMethods = New GALROREN.Main.Screens.StockLocationMovement.List.CustomMethods(Me)
        End If

        If _dataBinder Is Nothing Then
          _dataBinder = New GALROREN.Main.Screens.StockLocationMovement.List.DataBinder(Me)
        End If

        If _businessLogic Is Nothing Then
          _businessLogic = New GALROREN.Main.Screens.StockLocationMovement.List.BusinessLogic(Me)
        End If

        If _controller Is Nothing Then
          _controller = New GALROREN.Main.Screens.StockLocationMovement.List.Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New GALROREN.Main.Screens.StockLocationMovement.List.View(Me)
        End If

        ' CustomMethods is initialised first, then the default tab is selected, then the view is
        ' initialised.
        _customMethods.Initialise()

        Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()
      Catch ex As Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Only an aborted initialisation is reported to the main form as a critical screen error.
        If IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Describes the application of initial permissions on controls or fields.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      ' FilterPanelCollapseButton is not listed here; SetContentPanelVisibility sets its modal
      ' permission instead.
      With Fields
        .ExportStockLocationMovementReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .MovementTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ItemStockLocationTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FromLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FromHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .ToLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ToHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .ItemStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .PickListRefFilterTextBox.ControlPermissions.ApplyPermissionType()
        .StocktakeRefFilterTextBox.ControlPermissions.ApplyPermissionType()
        .DispatchOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .StockCageOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .IsInternalFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .AddedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AddedFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .AddedToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Describes the custom show screen logic of the screen.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      Fields.Tabs.SuspendDrawing()
      ' Events are suppressed only while the caches and grid are cleared, and re-enabled before
      ' Refresh runs.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
      ' Drops the cache item held for each combo-box filter and for the grid before the screen is
      ' refreshed.
      FILTER_PANEL_DATA.MovementTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ItemStockLocationTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.FromLocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ToLocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AddedByUID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' Runs while IsInitialised is still False, so content stays hidden unless the spawn
      ' parameters carry a call value; IsInitialised becomes True only afterwards.
      Refresh()

      IsInitialised = True

    End Sub

    ''' <summary>
    ''' Describes the logic on how the screen within the screen panel is refreshed.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try
        Fields.Tabs.SuspendDrawing()

        ' Super filter values are reset only on the first refresh after Initialise or ShowScreen.
        If Not IsInitialised Then BusinessLogic.ResetSuperFilterValues()

        ' The main filters are rebuilt on a first refresh, when the binder is dirty, or when the
        ' cached filter data is not valid for the current fields.
        If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          DataBinder.RefreshMainFilters()
        End If

        ' On a first show with no spawn call value, content stays hidden even when the filters are
        ' valid. On later refreshes with valid filters, visibility follows IsFilterButtonClicked.
        ' A visible-filter spawn value sets that flag True and leaves it set for later refreshes.
        If DataBinder.Filters_IsValid = False OrElse (SpawnParameters.HasSpawnCallValue = False AndAlso Not IsInitialised) Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          If SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = True
          End If
          IsContentShowing = IsFilterButtonClicked
        End If

        ' The filter panel collapse button's permission is also switched here.
        SetContentPanelVisibility(IsContentShowing)

        ' Only the Grid tab is handled; its data loads only while content is showing. If loading
        ' aborts, Exit Sub skips the remaining steps but still runs the Finally block.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid" ' ##SubTab : Grid
            If IsContentShowing Then BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            If IsAbortAndClose Then Exit Sub
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
        BusinessLogic.RefreshState()
        SelectInitialControl()

        If Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

        ' The filter panel collapses only when content is showing and auto-collapse is enabled;
        ' otherwise it is expanded, with the visibility flag passed either way.
        If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

      Catch ex As Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Runs on every exit path, including an exception or the early Exit Sub.
        Fields.Tabs.ResumeDrawing()

        ' Unlike Initialise, a critical error is reported only when IsNotValidation also holds.
        If IsAbortAndClose AndAlso IsNotValidation Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Describes the configuration of the view within the screen panel.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      ' _view is set in Initialise; before that this call throws a NullReferenceException.
      Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Describes the keydown event of the screen.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      BusinessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Describes the logic of selecting the next set of fields.
    ''' </summary>
    Public Overrides Sub SelectNext()
      ' The guards let this run before Initialise has created Fields.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub

    ''' <summary>
    ''' Describes the logic of selecting the previous set of fields.
    ''' </summary>
    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

    ''' <summary>
    ''' Describes the initial select control logic.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      ' Falls back to the first filter control when the base class supplies no initial control.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

#End Region

#Region " Friend Methods "

    ''' <summary>
    ''' The next control.
    ''' </summary>
    ''' <param name="currentControl">The current control.</param>
    ''' <param name="isForward">Determines if the control is moving forward.</param>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      ' The depth is counted before the limit check, so the default limit of 50 allows at most 50
      ' lookups. For example, from control A the next control B has TabStop False, so the search
      ' recurses; the following control C has TabStop True, so C is returned at depth 2. If no
      ' next control exists, or the limit is passed, the result is Nothing.
      currentIndex = currentIndex + 1

      If currentIndex > limit Then
        Return Nothing
      End If

      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
        Return GetNextControl(ctl, isForward, currentIndex, limit)
      Else
        Return ctl
      End If
    End Function

    ''' <summary>
    ''' Selects the next Control
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <param name="isForward"></param>
    ''' <remarks></remarks>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Unlike GetNextControl, this considers only tab stops, searches nested containers and wraps
      ' past the last control.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Selects the first Filter
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SelectFirstFilter()
      ' Starts just after the collapse button in the expanded filter panel and selects the next
      ' tab-stop control, wrapping if needed.
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Hides and disables all the panels used in the content controls panel
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
        ' Looks up the content panel through the main form's dock rather than through Screen; if
        ' it is not found, neither visibility nor the button permission changes.
        Dim ctl As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If ctl IsNot Nothing Then
          ctl.Visible = isVisible

          ' The collapse button is usable only while content is visible; it gets FullAccess when
          ' shown and AccessDenied when hidden.
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub

#End Region

  End Class

End Namespace
