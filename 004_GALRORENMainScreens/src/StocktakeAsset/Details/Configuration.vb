' Runs the "Add Stocktake Assets" screen. Configuration builds its helpers once and passes itself
' to each, so they all share its fields, flags and cached data. Initialise checks the Stocktake
' permission, builds the helpers and initialises the custom methods, the tabs and the view.
' ShowScreen clears cached data and calls Refresh, which rebinds controls and filters when needed,
' decides whether the content panel shows, reloads the grid, runs the post-refresh hook and sets
' the filter panel. Controller routes control events to BusinessLogic handlers, and State bundles
' seven read-only flags.
Namespace StocktakeAsset.Details

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration


#Region " Fields "

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  ''' <summary>
  ''' Defaults to True, so once the filters are valid the content shows until something sets this
  ''' False. Refresh copies it into IsContentShowing.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean = True

  Public Property SpawnParameters As SpawnParameters

  ''' <summary>
  ''' Holds the result of the last PostRefresh call. Refresh throws when it reports a screen-data
  ''' exception and shows its message when it has one.
  ''' </summary>
  Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

#End Region

#Region " Methods "

  ''' <summary>
  ''' Looks the content panel up by id on every access. It is typed Object, so the member calls made
  ''' through it by IsCancelButtonActive and the navigation methods bind late.
  ''' </summary>
  Friend Overloads ReadOnly Property Screen As Object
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

  Friend Overloads ReadOnly Property Fields As Fields
    Get
      ' The cast holds because Initialise assigns a Fields instance to the base field before this
      ' property is used.
      Return CType(MyBase._fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control's Name is exactly "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    ' Stored first because Refresh later reads HasVisibleFilterSpawnCallValue from it.
    Me.SpawnParameters = spawnParameters
    ' Resetting this makes the next Refresh rebind controls and filters no matter what.
    IsInitialised = False
    ClearAbortAndClose()

    ScreenName = "StocktakeAsset.Details"
    ScreenTitle = "Add Stocktake Assets"

    ' Checked before anything is built. On AccessDenied the method returns outside the Try, so
    ' ScreenCriticalError is not reached from here.
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stocktake"), "You do not have permission to access to this screen")
      Return
    End If

    Try
      ' Each helper is created only when null, so a repeated Initialise reuses the instances and
      ' the Controller does not add its handlers twice. The order matters: Controller's
      ' constructor reads config.Fields and config.BusinessLogic, so both must exist first.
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

      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If

      If _view Is Nothing Then
        _view = New View(Me)
      End If

      _customMethods.Initialise()
      Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()
    Catch ex As GALROREN.Common.Structures.ScreenDataException
      ' A ScreenDataException passes on its parameter text and user message, while any other
      ' exception is passed alone.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Finally also runs on success, but it escalates only when an abort flag was set.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    Dim screenFields = Me.Fields
    With screenFields
      .AddStocktakeAssetButton.ControlPermissions.ApplyPermissionType()
      .EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.ApplyPermissionType()
      .EditStocktakeButton.ControlPermissions.ApplyPermissionType()
      .StocktakeAssetTab.ControlPermissions.ApplyPermissionType()
      .StocktakeStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
      .IsRecentFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsCurrentUserFilterCheckBox.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()
    ' Events stay suppressed while the caches and the grid are cleared, so clearing does not fire
    ' handlers. Suppression ends before Refresh.
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

    SCREENDATA.CacheItem = Nothing

    StocktakeAssetGrid_DATA.CacheItem = Nothing
    Fields.StocktakeAssetGrid.Clear()

    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
    Refresh()
    DataBinder.SetControlInitialValues()
    ' Set only after the first Refresh, so that Refresh treats the screen as uninitialised and
    ' rebinds everything.
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()

      ' Example: when the screen is initialised, not dirty and SCREENDATA is valid, the rebind is
      ' skipped. If any one of these fails, RefreshControls runs.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
        _dataBinder.RefreshMainFilters()
      End If

      ' Invalid filters hide the content and reselect the default tab. Valid filters show the
      ' content only when IsFilterButtonClicked is set, which the first refresh forces to True if
      ' the spawn call carries a visible filter value.
      If Not _dataBinder.Filters_IsValid() Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
          IsFilterButtonClicked = True
        End If

        IsContentShowing = IsFilterButtonClicked
      End If

      SetContentPanelVisibility(IsContentShowing)

      ' Only the "StocktakeAsset" tab has a case. Returning on abort still runs Finally, but it
      ' skips ResumeDrawing and the rest of the refresh.
      Select Case Fields.Tabs.SelectedTab
        Case "StocktakeAsset"
          If IsContentShowing Then
            _businessLogic.RefreshGrids_StocktakeAssetTab(Nothing, Nothing)
          End If

          If IsAbortAndClose Then
            Return
          End If
      End Select

      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      ' A result flagged as a screen-data exception is rethrown so that the catch below handles it
      ' like any other ScreenDataException.
      CustomMethodResult = _customMethods.PostRefresh()
      If CustomMethodResult.IsScreenDataException Then
        Throw New GALROREN.Common.Structures.ScreenDataException(CustomMethodResult)
      End If

      If CustomMethodResult.HasMessage Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
      End If

      _businessLogic.RefreshState()
      SelectInitialControl()

      If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

      ' The panel collapses only when content is showing and auto-collapse is on. Otherwise
      ' ExpandFilterPanel is called with the same flag.
      If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()
    Catch ex As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike Initialise, escalation here also requires IsNotValidation.
      If IsAbortAndClose AndAlso IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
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

  ''' <summary>
  ''' Skips controls that are not tab stops by recursing, with currentIndex counting the steps. With
  ''' the default limit of 50, the calls in which currentIndex reaches 1 to 50 each do one lookup,
  ''' and the call that reaches 51 returns Nothing. A Nothing lookup result is returned as is.
  ''' </summary>
  Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
    Dim ctl As System.Windows.Forms.Control
    currentIndex += 1
    If currentIndex > limit Then
      ctl = Nothing
    Else
      ctl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
        ctl = GetNextControl(ctl, isForward, currentIndex, limit)
      End If
    End If
    Return ctl
  End Function

  Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
    ' Moves only between tab stops, searches nested containers and wraps past the last control.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Selects the first tab stop after the collapse button in the expanded filter panel.
    ' SelectInitialControl falls back to this when InitialControl is Nothing.
    With CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), System.Windows.Forms.Control)
      .SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End With
  End Sub

  Friend Sub SetContentPanelVisibility(isVisible As Boolean)
    With Fields
      ' If the content panel is not found, neither its visibility nor the collapse button's
      ' permission changes. A hidden content panel denies the collapse button.
      Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      If contentPanel IsNot Nothing Then
        contentPanel.Visible = isVisible
        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessEnabled
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
      End If
    End With

  End Sub

#End Region

End Class

''' <summary>
''' An immutable set of flags assigned once through the constructor, whose parameters follow the
''' property order.
''' </summary>
Public Structure State
  Public ReadOnly Property HasInvalidGrid As Boolean
  Public ReadOnly Property IsCancelled As Boolean
  Public ReadOnly Property IsComplete As Boolean
  Public ReadOnly Property IsNotDispatchPalletAssetWithReSort As Boolean
  Public ReadOnly Property IsNotStockCageAssetWithoutResort As Boolean
  Public ReadOnly Property IsStockCageAssetWithoutResort As Boolean
  Public ReadOnly Property StocktakeStockLocationID_IsComplete As Boolean

  Sub New(HasInvalidGrid As Boolean, IsCancelled As Boolean, IsComplete As Boolean, IsNotDispatchPalletAssetWithReSort As Boolean, IsNotStockCageAssetWithoutResort As Boolean, IsStockCageAssetWithoutResort As Boolean, StocktakeStockLocationID_IsComplete As Boolean)
    Me.HasInvalidGrid = HasInvalidGrid
    Me.IsCancelled = IsCancelled
    Me.IsComplete = IsComplete
    Me.IsNotDispatchPalletAssetWithReSort = IsNotDispatchPalletAssetWithReSort
    Me.IsNotStockCageAssetWithoutResort = IsNotStockCageAssetWithoutResort
    Me.IsStockCageAssetWithoutResort = IsStockCageAssetWithoutResort
    Me.StocktakeStockLocationID_IsComplete = StocktakeStockLocationID_IsComplete
  End Sub
End Structure

#Region " Controller "

''' <summary>
''' Only subscribes handlers in its constructor and keeps no fields of its own. Pressing Enter in
''' the location-name filter box calls the same handler as the Filter button.
''' </summary>
Public Class Controller

  Sub New(config As Configuration)
    With config.Fields
      AddHandler .AddStocktakeAssetButton.Click, AddressOf config.BusinessLogic.ADDSTOCKTAKEASSETBUTTON_Click
      AddHandler .EditStocktakeStockLocation_StockCageCompleteButton.Click, AddressOf config.BusinessLogic.EDITSTOCKTAKESTOCKLOCATION_STOCKCAGECOMPLETEBUTTON_Click
      AddHandler .EditStocktakeButton.Click, AddressOf config.BusinessLogic.EDITSTOCKTAKEBUTTON_Click
      AddHandler .StocktakeAssetGrid.ButtonClick, AddressOf config.BusinessLogic.StocktakeAssetGrid_ButtonClick
      AddHandler .StocktakeAssetGrid.RowDoubleClick, AddressOf config.BusinessLogic.StocktakeAssetGrid_RowDoubleClick
      AddHandler .FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler .FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler .FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler .FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      AddHandler .StocktakeStockLocationNameFilterTextBox.TextChanged, AddressOf config.BusinessLogic.StocktakeStockLocationNameFilterTextBox_TextChanged
      AddHandler .StocktakeStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler .IsRecentFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsRecentFilterCheckBox_ToggleStateChanged
      AddHandler .IsCurrentUserFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsCurrentUserFilterCheckBox_ToggleStateChanged
    End With

  End Sub

End Class

#End Region

End Namespace
