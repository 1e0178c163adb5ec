' Drives the asset check-in details screen: Initialise builds the screen's collaborators,
' ShowScreen clears the grid and performs the first Refresh, and Refresh reloads filters and grids
' and then runs the post-refresh custom method. Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View are each constructed with this object, which they share as the hub for state
' such as IsInitialised, IsContentShowing and IsFilterButtonClicked. Failures in Initialise and
' Refresh are routed to SetAbortAndClose and then reported through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms

Namespace SalesOrderLine_CheckIn.Details

Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region "Member Variables"

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  Private _IsFilterButtonClicked As Boolean
  Private _SpawnParameters As SpawnParameters
  Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

#End Region 'Member Variables

#Region "Constructors"

  Public Sub New()
    ' Starting as True means content is shown on the first Refresh as long as the filters are
    ' valid.
    IsFilterButtonClicked = True
  End Sub

#End Region 'Constructors

#Region "Member Properties"

  Public Property IsFilterButtonClicked() As Boolean
    Get
      Return _IsFilterButtonClicked
    End Get
    Set(ByVal value As Boolean)
      _IsFilterButtonClicked = value
    End Set
  End Property

  Public Property SpawnParameters() As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(ByVal value As SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property

  ''' <summary>
  ''' Represents a return value from a CustomMethod that can be used by other CustomMethods
  ''' </summary>
  Friend Property CustomMethodResult() As GALROREN.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(ByVal value As GALROREN.Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property

  Friend ReadOnly Property Screen As Object
    Get
      ' The content panel is looked up on every access, and because the result is typed Object,
      ' members such as ActiveControl and GetNextControl are resolved at run time.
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

  Friend ReadOnly Property Fields As Fields
    Get
      Return DirectCast(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' This is True only when focus is on a control whose Name is exactly "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods() As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region 'Member Properties

#Region "Methods"

  Public Overrides Sub Initialise(spawnParameters As  RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Clearing IsInitialised makes the next Refresh reload both the controls and the main filters.
    IsInitialised = False
    ClearAbortAndClose()
    ScreenName = "SalesOrderLine_CheckIn.Details"
    ScreenTitle = "Asset Check In"
    ' When access is denied, none of the collaborators are created and the view is not
    ' initialised.
    If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Check In") = PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Check In"), "You do not have permission to access to this screen")
    Else
      Try
        ' Each collaborator is created only on the first Initialise and reused afterwards, so the
        ' Controller adds its event handlers only once.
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
        ' The Controller must come after Fields and BusinessLogic, because its constructor
        ' subscribes BusinessLogic handlers to Fields controls.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If
        If _view Is Nothing Then
          _view = New View(Me)
        End If
        _customMethods.Initialise()
        Fields.Tabs.SelectDefaultTab()
        _view.Initialise()
      Catch e As ScreenDataException
        SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Any failure caught above sets the abort flag, so the critical-error report is made only
        ' after the cleanup has been decided.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End If
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .AddSalesOrderLine_CheckInButton.ControlPermissions.ApplyPermissionType()
      .StockLocation_DeliveryPalletCheckInButton.ControlPermissions.ApplyPermissionType()
      .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.ApplyPermissionType()
      .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.ApplyPermissionType()
      .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.ApplyPermissionType()
      .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.ApplyPermissionType()
      .MainTab.ControlPermissions.ApplyPermissionType()
      .DeliveryPalletStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
      .IsRecentFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsCurrentUserFilterCheckBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' prevent formatting_data events when rendering tabs
    Fields.Tabs.SuspendDrawing()
    ' Events are suppressed while the cached grid selection and the grid are cleared, so that
    ' clearing fires no handlers; they are re-enabled before Refresh so that its changes do raise
    ' events.
    Settings.WFSV.IsSuppressEvents = True

    ' clear any previous selection data from cache and controls
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()

    Settings.WFSV.IsSuppressEvents = False
    Refresh()
    _dataBinder.SetControlInitialValues()
    ' IsInitialised is set only after Refresh, so this first Refresh takes the full-reload path
    ' for both controls and filters.
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()
      ' After initialisation, controls are reloaded only when the DataBinder reports unsaved
      ' changes.
      If Not IsInitialised OrElse _dataBinder.IsDirty Then
        _dataBinder.RefreshControls()
      End If
      ' The main filters are also reloaded when the filter panel data no longer validates against
      ' Fields.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
        _dataBinder.RefreshMainFilters()
      End If

      ' if date entered is invalid, hide contents
      If Not _dataBinder.Filters_IsValid Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        ' On the first Refresh, spawn parameters that carry a visible filter value force the
        ' content to show.
        If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
          IsFilterButtonClicked = True
        End If
        IsContentShowing = IsFilterButtonClicked
      End If

      SetContentPanelVisibility(IsContentShowing)
      Select Case Fields.Tabs.SelectedTab
        Case "Main"
          If IsContentShowing Then
            _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
          End If
          ' An abort raised by the grid refresh ends Refresh here, and the remaining steps are
          ' skipped.
          If IsAbortAndClose Then
            Exit Sub
          End If
      End Select
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

      ' The result is kept in CustomMethodResult so that other custom methods can read it; a
      ' result flagged as a ScreenDataException is rethrown so that it reaches the abort handling
      ' below.
      CustomMethodResult = _customMethods.PostRefresh()
      If CustomMethodResult.IsScreenDataException Then
        Throw New ScreenDataException(CustomMethodResult)
      ElseIf CustomMethodResult.HasMessage Then
        MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
      End If

      _businessLogic.RefreshState()
      SelectInitialControl()

      If APSV.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

      ' The filter panel collapses automatically only when content is showing and the setting is
      ' on; otherwise it is expanded.
      If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If
      Fields.Tabs.ResumeDrawing()
    Catch e As ScreenDataException
      SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike Initialise, the critical error is raised here only when IsNotValidation is also
      ' true.
      If IsAbortAndClose AndAlso IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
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

  Friend Function GetNextControl(currentControl As  System.Windows.Forms.Control, isForward As  Boolean,
                                 Optional currentIndex As  Integer = 0, 
                                 Optional limit As  Integer = 50) As  System.Windows.Forms.Control
    ' currentIndex counts steps, so with the defaults the recursive call that receives 50 raises
    ' it to 51 and returns Nothing, which means at most 50 controls are examined.
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim result As  Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    ' Controls that are not tab stops are skipped by recursing from them; a Nothing result is
    ' returned as it is.
    If result IsNot Nothing AndAlso Not result.TabStop Then
      Return GetNextControl(currentControl:=result, isForward:=isForward, 
                            currentIndex:=currentIndex, limit:=limit)
    Else
      Return result
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As  System.Windows.Forms.Control, 
                               isForward As  Boolean)
    ' Wrap makes the search continue from the first control after the last one, and nested
    ' includes the children of container controls.
    Screen.SelectNextControl(
      ctl:=currentControl,
      forward:=isForward,
      tabStopOnly:=True,
      nested:=True,
      wrap:=True
    )
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starting from the collapse button and moving forward selects the first tab-stop control that
    ' follows it in the expanded filter panel.
    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  Friend Sub SetContentPanelVisibility(isVisible As  Boolean)
    With Fields
      Dim CONTENTPANEL As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      ' If the content panel is not found, neither its visibility nor the collapse button's
      ' permission is changed.
      If CONTENTPANEL IsNot Nothing Then
        CONTENTPANEL.Visible = isVisible
        If isVisible Then
          ' The collapse button is usable only while content is visible and is denied otherwise.
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        End If
      End If
    End With
  End Sub

#End Region 'Methods

End Class 'Configuration
End Namespace 'GALROREN.Main.Screens.SalesOrderLine_CheckIn.Details
