' Builds and drives the list screen for certificates of destruction. Initialise first checks the
' user's permission for the "Destruction Certificates" security group, then creates the Fields,
' DataBinder, BusinessLogic, Controller and View objects, each holding this configuration, and
' initialises the view. ShowScreen clears the cached filter items and the grid while events are
' suppressed, then calls Refresh. Refresh re-reads the filters when needed, decides whether the
' content panel shows, reloads the grid tab and updates state, focus, menu and filter panel.
' Errors in Initialise and Refresh go through SetAbortAndClose, and a flagged abort is reported to
' the main form as a critical error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers


Namespace DestructionCertificate.List
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Kept in fields so that a repeated Initialise reuses the same objects instead of building new
    ''' ones.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Starts True, so once the filters are valid Refresh shows the content without waiting for a
    ''' Filter click.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Declared without a type, so it returns Object and calls on it such as ActiveControl and
    ''' GetNextControl are resolved at run time; the content panel is looked up again on every read.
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
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Compares by control name, so it is True only when the focused control in the content
        ' panel is named exactly "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' The cast sits outside the Try, so an ISpawnParameters of another type throws an
      ' InvalidCastException straight to the caller.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' While this is False, Refresh treats the run as a first load: it always re-reads the main
      ' filters and lets a visible spawn filter value set IsFilterButtonClicked.
      Me.IsInitialised = False

      ' Clears any earlier abort so that the Finally check below reacts only to failures in this
      ' call.
      ClearAbortAndClose()

      ScreenName = "DestructionCertificate.List"
      ScreenTitle = "Certificates of Destruction"

      'Initial Permissions for this WHOLE screen
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Destruction Certificates", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        ' Returns before any helper object is built, so a denied user never gets fields, handlers
        ' or a view.
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Destruction Certificates"), "You do not have permission to access to this screen")
        Exit Sub
      End If
      Try
        ' Controller's constructor attaches handlers to Fields and BusinessLogic, so both must
        ' exist before it is created.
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
        ' Finally also runs after success, so the critical error is raised only when an abort was
        ' flagged.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields

        .DestructionCertificate_SignButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()

        .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
        .DestructionCertificateStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .DestroyedDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DestroyedDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()


      End With
    End Sub

    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      ' Keeps the handlers in BusinessLogic from firing while cached filter items and the grid are
      ' cleared.
      WFSV.IsSuppressEvents = True    'PreventUpdateCallsDuringInitialise
      FILTER_PANEL_DATA.DestructionCertificateStatusID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing


      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      ' Events are switched back on before Refresh, and IsInitialised is set only after it, so
      ' this Refresh runs as a first load.
      WFSV.IsSuppressEvents = False
      Refresh()
      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()
        ' Filters are re-read on a first load, when the data binder is dirty, or when the filter
        ' panel data no longer matches Fields.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If
        ' Invalid filters hide the content and return to the default tab. On a first load whose
        ' spawn parameters carry a visible filter value, IsFilterButtonClicked is forced True, so
        ' the grid shows at once.
        If Not _dataBinder.Filters_IsValid() Then
          Me.IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = True
          End If
          Me.IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(Me.IsContentShowing)

        ' Only the "Grid" tab has work here, and its grid loads only while content is showing. An
        ' abort during that load leaves Refresh early, and the remaining steps are skipped.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If Me.IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(sender:=Nothing, e:=Nothing)
            End If
            If Me.IsAbortAndClose Then Exit Sub
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()    'This makes sure there are no scroll bars in the filter panel

        _businessLogic.RefreshState()

        SelectInitialControl()


        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        ' Collapses the filter panel only when content is showing and auto-collapse is on; in
        ' every other case it expands it.
        If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' A flagged abort is reported only when IsNotValidation is True.
        If IsAbortAndClose AndAlso Me.IsNotValidation Then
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
    ''' Recursively skips controls whose TabStop is False. Each call adds one to currentIndex, so
    ''' with the defaults at most 50 lookups run: the call entered with index 50 raises it to 51 and
    ''' returns Nothing. Nothing is also returned when there is no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If

      Dim ctl As Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
        Return GetNextControl(currentControl:=ctl, isForward, currentIndex, limit)
      Else
        Return ctl
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
      ' Unlike GetNextControl, this lets the framework move focus, considering only tab stops,
      ' searching nested children and wrapping from the last control to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Searches forward from the collapse button, so focus goes to the first tab-stop control
      ' after it in the expanded filter panel.
      Dim expandedFilterPanel As Windows.Forms.Control = CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Windows.Forms.Control)
      expandedFilterPanel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
      With Fields
        ' When the content panel is not found, neither visibility nor the collapse button's
        ' permission changes.
        Dim cp As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        If cp IsNot Nothing Then
          cp.Visible = isVisible
          If isVisible Then
            ' The collapse button is usable only while content is visible; hiding the content
            ' denies access to it.
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub

  End Class


  ''' <summary>
  ''' Immutable pair of flags: both properties are read-only and set once by the constructor.
  ''' </summary>
  Public Structure State
    ReadOnly Property DestructionCertificateStatusIDFilter_NotUnSigned As Boolean
    ReadOnly Property HasInvalidGrid As Boolean

    Public Sub New(DestructionCertificateStatusIDFilter_NotUnSigned As Boolean, HasInvalidGrid As Boolean)
      Me.DestructionCertificateStatusIDFilter_NotUnSigned = DestructionCertificateStatusIDFilter_NotUnSigned
      Me.HasInvalidGrid = HasInvalidGrid
    End Sub

  End Structure

End Namespace
