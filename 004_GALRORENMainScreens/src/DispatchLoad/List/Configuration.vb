' Builds and drives the dispatch loads list screen. Initialise checks the "Dispatch" security
' group, then creates Fields, DataBinder, BusinessLogic, Controller and View, passing this
' configuration to each. ShowScreen clears cached filter and grid data and calls Refresh. Refresh
' decides from filter validity and IsFilterButtonClicked whether the content panel shows, loads
' the grid when the Grid tab is selected, and collapses or expands the filter panel. Failures in
' Initialise and Refresh are passed to SetAbortAndClose, and then to MainForm.ScreenCriticalError
' if the screen is set to abort. State holds one read-only flag about grid data.
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace DispatchLoad.List

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    'View holds the logic to render and create the screen UI
    Private _view As View

    Private _dataBinder As DataBinder

    Private _businessLogic As BusinessLogic

    Private _controller As Controller

    ''' <summary>
    ''' Setting IsFilterButtonClicked to True here means the first Refresh with valid filters shows
    ''' the content panel without a filter click.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      IsFilterButtonClicked = True
    End Sub

    ''' <summary>Gets or sets if the search has been started.</summary>
    Public Property IsFilterButtonClicked() As Boolean

    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' The result is typed Object, so calls made on it (ActiveControl, GetNextControl,
    ''' SelectNextControl) are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing)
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

    Friend ReadOnly Property Fields() As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True when the focused control in the content panel is named "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary> Called once when the screen is first initialised, after login.</summary>
    Public Overloads Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
      ' This cast sits outside the Try, so a spawn parameter of another type raises to the caller
      ' instead of reaching SetAbortAndClose.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Clearing IsInitialised makes the next Refresh take its first-load path, which resets the
      ' super filters and reloads the main filters.
      Me.IsInitialised = False

      ClearAbortAndClose()

      ScreenName = "DispatchLoad.List"

      ScreenTitle = "Dispatch Loads"

      ' The permission check runs before any collaborator is created, so a denied user leaves
      ' Fields, BusinessLogic and the others as Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for {"Dispatch"} Security Group", "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try
        ' Each collaborator is built only while it is still Nothing, so a repeat Initialise reuses
        ' existing instances. Controller comes after Fields and BusinessLogic because its
        ' constructor reads both. View is created last.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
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

        Fields.Tabs.SelectDefaultTab(True)

        _view.Initialise()

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Finally runs after either Catch, so a screen marked to abort is reported once, whichever
        ' exception type occurred.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>Called once when the screen is first initialised in order to apply the initial permissions for the users security group.</summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .AddDispatchLoadButton.ControlPermissions.ApplyPermissionType()

        .ExportDispatchLoadButton.ControlPermissions.ApplyPermissionType()
        'Tabs
        .GridTab.ControlPermissions.ApplyPermissionType()

        'FilterControls

        .DispatchLoadNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .FilterDispatchLoadStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .LoadTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .HaulierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .IsChargeableFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>This method is called immedately before showing the screen when it is added as a tab.</summary>
    Public Overrides Sub ShowScreen()

      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed while the cached filter items and the grid are cleared, so change
      ' handlers do not react to the reset.
      WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.FilterDispatchLoadStatusID_CACHEITEM = Nothing

      FILTER_PANEL_DATA.LoadTypeID_CACHEITEM = Nothing

      FILTER_PANEL_DATA.HaulierID_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, which selects its first-load path.
      ' IsInitialised becomes True only after that pass.
      Refresh()

      IsInitialised = True
    End Sub

    ''' <summary>Recall the screen's data and refresh all controls.</summary>
    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        If Not IsInitialised Then
          _businessLogic.ResetSuperFilterValues()
        End If

        ' The main filters reload on first load, when the binder is dirty, or when the filter
        ' panel data no longer validates against Fields.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' With invalid filters the content is hidden and the default tab is selected, whatever
        ' IsFilterButtonClicked holds.
        If Not _dataBinder.Filters_IsValid() Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          If Not IsInitialised Then
            ' On first load, a spawn call carrying a visible filter value forces the search on.
            If SpawnParameters.HasVisibleFilterSpawnCallValue Then
              ' filter nav spanwer has attempted to spawn this screen. 
              ' wants to display and pefrm ste auto search displaying all tickets
              IsFilterButtonClicked = True
            End If
          End If

          ' For example, valid filters with IsFilterButtonClicked False leave the content hidden,
          ' and the filter panel is expanded further down.
          IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        ' Only the "Grid" tab loads data. Any other selected tab skips the grid refresh.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If

            ' If the grid refresh flagged an abort, the remaining steps are skipped, but Finally
            ' still resumes drawing and reports the error.
            If IsAbortAndClose Then
              Exit Sub
            End If
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(FILTER_PANEL, Nothing).ResetScrollbars()

        _businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        ' After a search the filter panel collapses only when auto-collapse is on. In every other
        ' case it is expanded.
        If IsContentShowing Then
          If WFSV.IsAutoCollapseFilterPanel Then
            ' auto collpase after a search
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
          Else
            ' otherwise, expand teh filter panel  
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
          End If
        Else
          ' no search requested, expand filter panel 
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        Fields.Tabs.ResumeDrawing()

        ' The critical error is raised only when the abort is not a validation failure.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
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
        InitialControl.[Select]()
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Walks the screen's tab order, recursing past controls whose TabStop is False. Each call
    ''' raises currentIndex by one, so with the default limit of 50 the walk returns Nothing once a
    ''' 51st call is reached. It also returns Nothing when the screen has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1

      If currentIndex > limit Then
        Return Nothing
      End If

      Dim returnCtrl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

      If returnCtrl IsNot Nothing AndAlso Not returnCtrl.TabStop Then
        Return GetNextControl(currentControl:=returnCtrl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
      End If

      Return returnCtrl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' tabStopOnly, nested and wrap are all True, so moving forward from the last tab-stop
      ' control wraps to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Starting from the collapse button in the expanded filter panel and moving forward focuses
      ' the first tab-stop filter control after it.
      CType(ScreenWindow.ScreenPanel.FindPanelById(EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' If the content panel is not found, neither its visibility nor the collapse button changes.
    ''' Otherwise the collapse button is usable only while content is visible.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
        Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CONTENT_PANEL)
        If contentPanel IsNot Nothing Then
          contentPanel.Visible = isVisible

          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessFull
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub

  End Class


  ''' <summary>
  ''' An immutable snapshot whose only value is set by the constructor.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(ByVal HasNoGridData As Boolean)
      Me.HasNoGridData = HasNoGridData
    End Sub

  End Structure

End Namespace
