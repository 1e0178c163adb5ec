' Builds and runs one screen whose access is gated by the "Client SIM IMEI Numbers" permission.
' Initialise creates the screen's collaborators once each and hands them this object, so they
' share Fields, flags and each other through it. ShowScreen clears the cached filter and grid
' data, then calls Refresh, then sets initial control values. Refresh decides whether to reload
' controls and filters and whether the content panel shows. It then refreshes the Main tab and
' runs the PostRefresh hook. Any failure in Initialise or Refresh sets abort-and-close and reports
' a critical error to the main form.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TxnControls
Imports RalnoRo.WinForms.Interfaces

Namespace ClientSIMIMEINo.Details
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Declarations "

    ''' <summary>
    ''' Collaborators are created lazily in Initialise and reused if Initialise runs again on the
    ''' same object.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region ' Private Declarations

#Region " Public Declarations "

    ''' <summary>
    ''' Starts True, so once filters are valid Refresh shows content unless something else clears
    ''' this flag.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    ''' <summary>
    ''' Assigned by casting in Initialise before its Try block, so an incompatible ISpawnParameters
    ''' throws outside the abort handling.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

#End Region ' Public Declarations

#Region " Interface Declarations "

    ''' <summary>
    ''' Holds the latest PostRefresh result, which Refresh inspects for a screen data exception and
    ''' for a user message.
    ''' </summary>
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

#End Region ' Interface Declarations

#Region " Custom Declarations "

#Region " Properties "

    ''' <summary>
    ''' Looks the content panel up on every access; being typed Object, members such as
    ''' ActiveControl and GetNextControl are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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

    Friend ReadOnly Property Fields As Fields
        Get
            ' Returns Nothing until Initialise has assigned _fields.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the content panel's focused control has the exact name
            ' "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region ' Properties

#Region " Methods "

#Region " Base "

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' Resets the initialised and abort state first, so a repeated Initialise does not inherit
        ' a previous run's outcome.
        MyBase.IsInitialised = False
        MyBase.ClearAbortAndClose()
        MyBase.ScreenName = "ClientSIMIMEINo.Details"
        MyBase.ScreenTitle = "SIM IMEI Numbers"

        ' Checked before the Try block, so on denial no collaborator is built and the Finally
        ' below does not run.
        If (RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client SIM IMEI Numbers") = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
            MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client SIM IMEI Numbers"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' Fields comes first because the later collaborators reach it through this object.
            ' Controller follows BusinessLogic because its constructor subscribes BusinessLogic
            ' handlers to Fields controls.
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

        Catch ex As Common.Structures.ScreenDataException
            MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex)
        Finally
            If MyBase.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Applies permission types to these eleven controls only; the grid and filter panel buttons
    ''' are not touched here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ExportClientSIMIMEIReportButton.ControlPermissions.ApplyPermissionType()
            .Main_EditExcelImport_ClientSIMIMEIButton.ControlPermissions.ApplyPermissionType()
            .Main_EditClientSIMIMEIButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .UsedFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .UsedToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .IsUsedFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsUnusedFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Drawing is suspended before the clear, so the emptied grid is not painted before Refresh
        ' repaints it.
        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while the cache and grid are reset, so change handlers do not
        ' react to the reset itself.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here (set so by Initialise), so Refresh forces both the
        ' control refresh and the filter refresh.
        Me.Refresh()

        _dataBinder.SetControlInitialValues()

        ' From now on, Refresh reloads controls only when the binder is dirty.
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            If Not Me.IsInitialised OrElse _dataBinder.IsDirty Then
                _dataBinder.RefreshControls()
            End If

            ' Filters are also rebuilt when the cached filter data no longer validates against the
            ' current Fields.
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            If Not _dataBinder.Filters_IsValid Then
                Me.IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' Only on the first refresh: for example, a spawn carrying a visible filter value
                ' sets the flag so content shows at once.
                If Not Me.IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    Me.IsFilterButtonClicked = True
                End If

                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the "Main" tab is handled. Its grid loads only while content is visible, and
            ' abort is checked because that load may set it.
            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                    End If
                    If Me.IsAbortAndClose Then Exit Sub
                    _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.SelectedTabChanged)
            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            ' A screen-data result is rethrown so it takes the same abort path as the catch blocks
            ' below.
            Me.CustomMethodResult = Me._customMethods.PostRefresh()
            If Me.CustomMethodResult.IsScreenDataException Then
                Throw New Common.Structures.ScreenDataException(Me.CustomMethodResult)
            End If
            If Me.CustomMethodResult.HasMessage Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.UserMessage)
            End If

            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If Common.Helpers.APSV.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

            ' Content that is showing collapses the filter panel only when the auto-collapse
            ' setting is on; every other case expands it.
            If Me.IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

        Catch ex As Common.Structures.ScreenDataException
            MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            ' Exit Sub inside Catch still runs the Finally block.
            Exit Sub
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex)
            Exit Sub
        Finally
            ' Fields or its Tabs can be Nothing if Refresh runs before Initialise built them.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.ResumeDrawing()
            End If

            ' On abort outside validation, the dirty flag is cleared and permissions are
            ' recomputed before the main form is told.
            If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.SelectedTabChanged)
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
        Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
        Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' Falls back to the first filter control when no initial control is set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

#End Region ' Base

#Region " Form "

    ''' <summary>
    ''' Skips controls whose TabStop is False by recursing, counting calls in currentIndex. With the
    ''' default limit 50, the 51st call returns Nothing. It also returns Nothing when the panel has
    ''' no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1

        If currentIndex > limit Then Return Nothing

        Dim retCtl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If retCtl IsNot Nothing AndAlso Not retCtl.TabStop Then
            Return GetNextControl(retCtl, isForward, currentIndex, limit)
        End If

        Return retCtl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves focus among tab stops, including nested controls, wrapping past the last control.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Focuses the first tab-stop control after the collapse button inside the expanded filter
        ' panel, wrapping if needed.
        CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Finds the content panel through the main form's dock. If the panel is absent, nothing
    ''' changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields
            Dim pnl As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If pnl IsNot Nothing Then
                CType(pnl, System.Windows.Forms.Control).Visible = isVisible
                ' While content is hidden, the collapse button is denied, so the filter panel
                ' stays open with nothing to reveal.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If

        End With
    End Sub

#End Region ' Form

#End Region ' Methods

#End Region ' Custom Declarations

End Class
End Namespace
