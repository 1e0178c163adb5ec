' Runs the Repat Asset Imports list screen and acts as the hub that its fields, data binder,
' business logic, controller and view all receive and share. Initialise first checks the user's
' "Asset Repatriation" permission, then creates each component once. ShowScreen clears the cached
' filter and grid data and calls Refresh. Refresh reloads the filter lists when needed, decides
' from filter validity and IsFilterButtonClicked whether the content panel shows, and loads the
' grid on the Grid tab. Failures on either path set the abort-and-close state, which the Finally
' blocks report through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace RepatAssetAction.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Members "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' Starts as True. Once the filters are valid, Refresh shows the content panel only while this
    ''' flag is set.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True
    Private _SpawnParameters As SpawnParameters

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

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend ReadOnly Property Screen
        Get
            ' Looked up on every access, so it always returns the content panel currently held by
            ' the screen window. Keyboard navigation and IsCancelButtonActive both work against
            ' it.
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' True only when the focused control on the content panel is named "CancelButton".
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region

#Region " Initialise "

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        ' Stored first because Refresh reads HasVisibleFilterSpawnCallValue from it on the first
        ' load.
        Me.SpawnParameters = spawnParameters

        ' Resetting this makes the next Refresh act as a first load: it clears the filter values
        ' and reloads the filter lists.
        IsInitialised = False

        ClearAbortAndClose()

        ScreenName = "RepatAssetAction.List"
        ScreenTitle = "Repat Asset Imports"

        ' On Access Denied the method exits before any component is created, so none of the later
        ' setup runs.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Repatriation") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Repatriation"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' The Nothing guards let Initialise run again without rebuilding components or
            ' attaching the controller's event handlers a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' The Controller must come after Fields and BusinessLogic, because its constructor
            ' reads both through this instance to wire the events.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch sdex As GALROREN.Common.Structures.ScreenDataException

            ' The screen data exception carries parameter text and a user-facing message, and both
            ' are passed on to the abort state.
            SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' Sits in Finally so the critical error is reported whichever Catch set the abort
            ' flag.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

#End Region

#Region " Apply Initial Permissions "

    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .GridTab.ControlPermissions.ApplyPermissionType()

            .ImportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AddedDateFilterDatePicker.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region " Show Screen "

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Events stay suppressed while the caches and grid are cleared, so the filter and grid
        ' handlers do not react to the reset.
        WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.ImportStatusID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing

        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' Drawing was suspended above, and Refresh resumes it at its end.
        Refresh()

        ' Set only after Refresh has run, so that first Refresh still sees an uninitialised screen
        ' and applies the spawn parameters.
        IsInitialised = True

    End Sub

#End Region

#Region " Refresh "

    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            'Set Filter Data
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

            ' An out-of-range date filter hides the content whatever IsFilterButtonClicked says.
            ' For example, a date below the picker's MinValue hides the content panel, denies the
            ' collapse button, skips the grid load and leaves the filter panel expanded.
            If _dataBinder.Filters_IsValid() = False Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else

                ' On first load, a spawn call that carries a visible filter value shows the
                ' content as though Filter had been pressed.
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If

                IsContentShowing = IsFilterButtonClicked

            End If

            SetContentPanelVisibility(IsContentShowing)

            Select Case Fields.Tabs.SelectedTab

                Case "Grid"

                    ' The grid is queried only while content is showing. If the load fails, Exit
                    ' Sub skips ResumeDrawing and the remaining steps, but the Finally block still
                    ' runs.
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    If IsAbortAndClose Then Exit Sub

            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content is showing and the user's auto-collapse
            ' setting is on; in every other case it is expanded.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then

                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else

                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()

        Catch sdex As GALROREN.Common.Structures.ScreenDataException

            SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' Unlike Initialise, reporting here also requires IsNotValidation.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

#End Region

#Region " GetScreenView "

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen()

    End Function

#End Region

#Region " KeyDown "

    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

#End Region

#Region " Select Next "

    Public Overrides Sub SelectNext()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

    End Sub

#End Region

#Region " Select Previous "

    Public Overrides Sub SelectPrevious()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

    End Sub

#End Region

#Region " Select Initial Control "

    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If

    End Sub

#End Region

#Region " Get Next Control "

    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

        ' The counter is raised before the check, so with the default limit of 50 the 51st nested
        ' call returns Nothing. This stops the search on a long run of non-tab-stop controls.
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim newControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If newControl IsNot Nothing AndAlso newControl.TabStop = False Then
            ' Controls without a tab stop are skipped by recursing from the skipped control in the
            ' same direction.
            Return GetNextControl(newControl, isForward, currentIndex, limit)
        Else
            Return newControl
        End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

        ' Uses the standard WinForms tab order: tab stops only, nested containers included,
        ' wrapping at the ends.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstFilter()

        ' The search starts from the collapse button, so focus lands on the first tab-stop control
        ' after it in the expanded filter panel.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

#End Region

#Region " Set Content Panel Visibility "

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Fields

            ' The panel is taken from the main form's dock, not from ScreenWindow. If it is not
            ' found, neither its visibility nor the button permission changes.
            Dim layoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If layoutPanel IsNot Nothing Then
                layoutPanel.Visible = isVisible

                ' The collapse button is denied while the content is hidden, so the filter panel
                ' cannot be collapsed when nothing would be shown.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If

            End If
        End With

    End Sub

#End Region

End Class
End Namespace
