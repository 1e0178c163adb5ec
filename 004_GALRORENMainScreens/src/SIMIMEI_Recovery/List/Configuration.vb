Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.WebApi

Namespace SIMIMEI_Recovery.List
''' <summary>
''' Settings for the recovered SIM/IMEI list screen. It owns the fields, data binder, business
''' logic, controller and view, and drives the initialise, show and refresh cycle.
''' </summary>
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " INIT "


  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  'Default to True so the screen will be initially displayed.
  Public Property IsFilterButtonClicked As Boolean = True
  Public Property SpawnParameters As SpawnParameters

  Friend ReadOnly Property Screen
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
      Return CType(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' Goes by the active control's name, so this only holds while the cancel button keeps the
      ' name "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    Me.SpawnParameters = spawnParameters

    IsInitialised = False
    ClearAbortAndClose()

    ScreenName = "SIMIMEI_Recovery.List"
    ScreenTitle = "Recovered SIM IMEI"

    ' The permission check runs before any component is built. On denial the method returns with
    ' Fields still Nothing, which is why SelectNext and SelectPrevious test it first.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client SIM IMEI Numbers", False) = PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client SIM IMEI Numbers"), "You do not have permission to access to this screen")
      Exit Sub
    End If
    'Initialise the screen
    Try
      ' Each component is built only once per instance, so a later Initialise reuses them. The
      ' Controller must come after Fields and BusinessLogic because its constructor wires their
      ' events.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      'Set the default tab i.e. the Grid tab
      Fields.Tabs.SelectDefaultTab(True)

      'Perform any other view initialisation
      _view.Initialise()

    Catch cex As ScreenDataException
      SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Both catch blocks set the abort flag, so the critical error is reported once here
      ' whichever exception occurred.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If

    End Try

  End Sub
  Public Overrides Sub ApplyInitialPermissions()

    With Fields
      .ExportToExcelButton.ControlPermissions.ApplyPermissionType()
      .GridTab.ControlPermissions.ApplyPermissionType()

      .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      .RecoveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .RecoveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()

      .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

    End With

  End Sub
  Public Overrides Sub ShowScreen()

    Fields.Tabs.SuspendDrawing()
    ' Events are suppressed while cached filter data and the grid are cleared, so the change
    ' handlers do not fire on the cleared values.
    WFSV.IsSuppressEvents = True

    'Clear down any filters data from previous runs
    FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False


    'Show the screen and initialise the screen content
    Refresh()

    ' This is set only after the first Refresh, so that run reloads the filters and may apply
    ' spawn parameters.
    IsInitialised = True

  End Sub

#End Region


  Public Overrides Sub Refresh()

    Try
      Fields.Tabs.SuspendDrawing()

      'Refresh any data in the filter panel which has changed
      If Not IsInitialised _
          OrElse _dataBinder.IsDirty _
          OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
        ' Filters reload on the first run, when the binder is dirty, or when the cached filter
        ' data no longer matches the fields.
        _dataBinder.RefreshMainFilters()
      End If

      'If the filters do not have valid data then hide the content panel 
      If Not _dataBinder.Filters_IsValid Then
        ' Invalid filters always hide the content and return to the default tab, whatever
        ' IsFilterButtonClicked holds.
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else

        'Only override the display of the filter panel if this is the first
        'run of this screen instance and the spawn parameters are specified 
        If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
          IsFilterButtonClicked = True
        End If

        IsContentShowing = IsFilterButtonClicked
      End If
      'Show/hide the Content Panel
      SetContentPanelVisibility(IsContentShowing)

      Select Case Fields.Tabs.SelectedTab
        Case "Grid"
          If IsContentShowing Then
            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          End If
          ' An abort raised by the grid refresh skips the remaining steps. The Finally block still
          ' runs.
          If IsAbortAndClose Then Exit Sub
      End Select

      'Resets scroll bars so that no part of the filter panel can be cut off
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      'Refresh the screen settings e.g. security permissions
      _businessLogic.RefreshState()

      'Set the focus on the correct control
      SelectInitialControl()

      'Refresh the menu item counts
      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      'Show/hide the filter panel
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

    Catch cex As ScreenDataException
      SetAbortAndClose(cex, cex.Message, cex.ParameterText, cex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.ResumeDrawing()

      'Throw up an ABORT message asking if the user wants to save data before closing this screen
      If IsAbortAndClose Then
        ' When IsNotValidation is false, the error has already been logged and shown, so no
        ' critical error dialog is raised.
        If IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        Else
          'An error has occurred during the initialise of the screen which means
          'the settings could not be loaded for this screen.  The error has been logged
          'and an error message displayed by the cache item.
        End If
      End If

    End Try

  End Sub
  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

  'Overrides required when the screen is hosted in the AlertsForm
#Region "Alerts Overrides - do not change These"
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

#End Region

#Region " Interface - IMainForm "


  ''' <summary>
  ''' Selects the next tab
  ''' </summary>
  Public Overrides Sub SelectNext()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub

  ''' <summary>
  ''' Selects the previous tab
  ''' </summary>
  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub

  ''' <summary>
  ''' Sets the focus on the initial control, which can be set at screen level or column level.
  ''' This will be called the first time the screen is shown and also whenever the filtered data is loaded i.e. refreshed.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub


#End Region


#Region " INTERNAL METHODS "

  'NOTE: this calls the .NET GetNextControl
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Int32 = 0, Optional limit As Int32 = 50) As Control

    ' Each recursive step adds one to currentIndex. With the default limit of 50, the 51st step
    ' returns Nothing, which ends cycles of controls that are not tab stops.
    currentIndex += 1
    If currentIndex > limit Then Return Nothing 'We have an infinite loop, which is why it would be good to return nothing here!

    Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    ' Controls with TabStop off are skipped by recursing from them in the same direction.
    If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
      Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    Else
      Return nextControl
    End If

  End Function
  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  ''' <summary>
  ''' Select the first filter in the expanded filter panel
  ''' </summary>
  Friend Sub SelectFirstFilter()
    ' The search starts from the collapse button, so focus lands on the first tab-stop control
    ' after it.
    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  ''' <summary>
  ''' Show/hide content panel
  ''' </summary>
  Friend Sub SetContentPanelVisibility(isVisible As Boolean)

    With Fields

      Dim p As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      ' If the content panel is not found, neither visibility nor the collapse button's permission
      ' changes.
      If p IsNot Nothing Then
        p.Visible = isVisible
        If isVisible Then
          ' The collapse button is fully accessible only while the content panel is visible.
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
      End If

    End With

  End Sub

#End Region

End Class

''' <summary>
''' Immutable snapshot of whether the grid has no data.
''' </summary>
Public Structure State

  Public ReadOnly Property HasNoGridData As Boolean

  Public Sub New(HasNoGridData As Boolean)
    Me.HasNoGridData = HasNoGridData
  End Sub

End Structure
End Namespace
