' Sets up and drives a details screen that lists checked-in conveyor movements with a filter panel
' and a single grid tab. Initialise checks the user's permission, builds the screen's
' collaborators once, and hands each one this instance so they can reach one another through its
' properties. ShowScreen clears any cached grid data and then calls Refresh while IsInitialised is
' still False, so the first-time filter defaults apply. Refresh reloads filters, decides whether
' the content panel shows, refreshes the grid, and collapses or expands the filter panel. Failures
' go through SetAbortAndClose, and ScreenCriticalError reports them.
Option Explicit On

Imports RalnoRo.WinForms
Imports GALROREN.Common.Helpers

Namespace Movement_CheckedIn.Details

  Public Class Configuration
    Inherits Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Starts as True, so the content shows on the first Refresh. Refresh copies this value into
    ''' IsContentShowing whenever the filters are valid.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As Common.Structures.ICustomMethodResult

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

    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As Common.Structures.ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

    ''' <summary>
    ''' The content panel is looked up on every access, and its type is Object. Calls made on it,
    ''' such as ActiveControl and GetNextControl, are therefore resolved at run time.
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

    Friend Overloads ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As Interfaces.ISpawnParameters)

      ' This cast runs outside the Try. If the caller passes another ISpawnParameters
      ' implementation, the InvalidCastException goes straight to the caller and skips
      ' SetAbortAndClose.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Resetting this flag makes the next Refresh and RefreshMainFilters act as a first pass,
      ' which reapplies the default filter checkbox values.
      IsInitialised = False

      ClearAbortAndClose()

      ScreenName = "Movement_CheckedIn.Details"
      ScreenTitle = "Conveyor CI Movements"

      ' When access is denied, no collaborator is created and no view is built.
      If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Conveyor Movements", False) = Security.PermissionType.AccessDenied Then
        Dim message As String = String.Format("User has Access Denied permission for {0} Security Group", "Conveyor Movements")
        AccessDenied(message, "You do not have permission to access to this screen", "Initialise")
      Else
        Try

          ' Each collaborator is created only when it is missing. A second Initialise on the same
          ' instance reuses the existing objects and just runs their initialisation again.
          If _fields Is Nothing Then _fields = New Fields(Me)
          If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
          If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
          If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
          If _controller Is Nothing Then _controller = New Controller(Me)
          If _view Is Nothing Then _view = New View(Me)

          _customMethods.Initialise()
          Fields.Tabs.SelectDefaultTab(True)
          _view.Initialise()

        Catch ex As GALROREN.Common.Structures.ScreenDataException

          SetAbortAndClose(ex, ex.UserErrorMessage, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement_CheckedIn\Movement_CheckedIn.Details\Configuration.vb", "Initialise")

        Catch ex As Exception

          SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement_CheckedIn\Movement_CheckedIn.Details\Configuration.vb", "Initialise")

        Finally

          ' Runs after either Catch has set the abort flag, so the critical error is reported
          ' once, here.
          If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If

        End Try
      End If

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .AddSalesOrderLine_WorkReqButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .IsRecentFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsCurrentUserFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Events are suppressed while the cached grid data and the grid are cleared, so clearing
      ' does not fire change handlers. They are switched back on before Refresh.
      Fields.Tabs.SuspendDrawing()

      Settings.WFSV.IsSuppressEvents = True
      Screens.Movement_CheckedIn.Details.Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      Settings.WFSV.IsSuppressEvents = False

      Refresh()

      ' This is set only after the first Refresh, which lets that Refresh and RefreshMainFilters
      ' see the screen as not yet initialised.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' Filters are rebuilt on the first pass, when the binder reports unsaved changes, or when
        ' the filter panel data fails validation.
        If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not Screens.Movement_CheckedIn.Details.FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' DataBinder.Filters_IsValid returns True unconditionally, so the Else branch runs on
        ' every call.
        If Not DataBinder.Filters_IsValid() Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          ' On the first pass, a visible filter spawn value forces the content to show. After
          ' that, the last IsFilterButtonClicked value is kept.
          If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = True
          End If
          IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        ' Only the "Grid" tab has content to load. If the grid refresh sets the abort flag, the
        ' Exit Sub still passes through the Finally block, which reports the error.
        Select Case Fields.Tabs.SelectedTab

          Case "Grid"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If
            If IsAbortAndClose Then
              Exit Sub
            End If

        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        _businessLogic.RefreshState()
        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        ' The filter panel collapses only when content is showing and the auto-collapse setting is
        ' on. In every other case it is expanded.
        If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
          Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As GALROREN.Common.Structures.ScreenDataException

        SetAbortAndClose(ex, ex.UserErrorMessage, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement_CheckedIn\Movement_CheckedIn.Details\Configuration.vb", "Refresh")

      Catch ex As Exception

        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement_CheckedIn\Movement_CheckedIn.Details\Configuration.vb", "Refresh")

      Finally

        ' Unlike Initialise, this reports the critical error only when IsNotValidation is also
        ' true.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()
      If Fields IsNot Nothing Then
        If Fields.Tabs IsNot Nothing Then
          Fields.Tabs.SelectNext()
        End If
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing Then
        If Fields.Tabs IsNot Nothing Then
          Fields.Tabs.SelectPrevious()
        End If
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
    ''' Walks the tab order, recursing past controls whose TabStop is False. currentIndex counts
    ''' steps against limit. With the defaults, the first call raises the index to 1, and if every
    ''' control is skipped the call at index 51 returns Nothing, so at most 50 controls are
    ''' examined. The result can also be Nothing when the panel finds no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      currentIndex += 1

      If currentIndex > limit Then
        Return Nothing
      Else
        Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
          Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
          Return nextControl
        End If
      End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

      ' Only controls with TabStop set are chosen, controls inside nested containers are included,
      ' and the search wraps from the last control back to the first.
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub


    Friend Sub SelectFirstFilter()
      ' Focuses the first tab-stop control after the collapse button inside the expanded filter
      ' panel. This is the fallback when no InitialControl is set.
      CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Fields

        ' If the dock has no content panel, nothing changes, including the collapse button's
        ' permission.
        Dim panel As Layout.Panels.LayoutPanel = Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        If panel IsNot Nothing Then
          panel.Visible = isVisible
          If isVisible Then
            ' The collapse button is enabled only while content is visible, so the filter panel
            ' cannot be collapsed onto an empty screen.
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessGranted
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
          End If
        End If

      End With

    End Sub

  End Class

  ''' <summary>
  ''' An immutable value that records whether the grid holds invalid rows. Its only property is set
  ''' through the constructor.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property HasInvalidGrid As Boolean

    Public Sub New(ByVal HasInvalidGrid As Boolean)
      _HasInvalidGrid = HasInvalidGrid
    End Sub

  End Structure

End Namespace
