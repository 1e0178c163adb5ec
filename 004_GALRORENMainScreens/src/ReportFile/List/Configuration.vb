' Drives a report-file list screen. Initialise checks the "Client Reports" permission, then
' creates the fields, data binder, business logic, controller and view, passing each one this
' object so they can reach one another through its Friend properties. ShowScreen clears the filter
' and grid cache items while events are suppressed, calls Refresh, and only then sets
' IsInitialised. Because of that order, the Refresh inside ShowScreen rebuilds the main filters.
' Refresh decides whether the content panel is shown, loads the grid tab when it is, and collapses
' or expands the filter panel. Errors in Initialise and Refresh go through SetAbortAndClose and
' are reported with MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace ReportFile.List
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Starts True, so content shows whenever the filters are valid until something sets it
        ''' False. On the first refresh, Refresh also forces it True when the spawn parameters carry
        ''' a visible filter value.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Declared without a type, so it returns Object. It is the content panel found by id in
        ''' the screen window, and GetNextControl, SelectNextControl and IsCancelButtonActive all
        ''' work against it.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' Reset so that the next Refresh takes its first-time path and repopulates the main
            ' filters.
            IsInitialised = False

            ' Clears any abort state left from an earlier run, because the Finally block below
            ' decides whether to report a critical error from IsAbortAndClose.
            ClearAbortAndClose()

            'call base screen name and screen title
            MyBase.ScreenName = "ReportFile.List"
            MyBase.ScreenTitle = "Client Portal Reports"

            'Cancel screen instance if user has Access Denied permission
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Reports") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' On denial the method returns before any helper object is built, so Fields,
                ' BusinessLogic and the view stay as they were.
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Reports"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            ' Each helper is created only when it is still Nothing, so calling Initialise again
            ' reuses the existing instances. Order matters: the Controller constructor reads
            ' Fields and BusinessLogic to attach handlers, so both must exist before it runs.
            Try
                'management of auto created forms data fields and filters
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

                'create the view for the screen (create fields, tabs and add sections to fields / tabs)
                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                Fields.Tabs.SelectDefaultTab(True)

                'creates the screen view (fields, filters etc)
                _view.Initialise()

            Catch ds As GALROREN.Common.Structures.ScreenDataException
                MyBase.SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage)
            Catch ex As Exception
                MyBase.SetAbortAndClose(ex)
            Finally
                ' The Finally block runs whether or not an exception was caught. Either catch sets
                ' the abort state, so any failure above is reported to the main form.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the default permission type to the generate button, the grid tab and the filter
        ''' controls named below. A control not named here gets no default permission from this
        ''' method.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            Dim screenFields As Fields = Me.Fields

            ' apply default security to buttons
            screenFields.GenerateReportFilesButton.ControlPermissions.ApplyPermissionType()

            ' apply default security to tabs
            screenFields.GridTab.ControlPermissions.ApplyPermissionType()

            ' apply default security to filters
            screenFields.DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            screenFields.DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            screenFields.ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.ReportTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.IsMonthFilterCheckBox.ControlPermissions.ApplyPermissionType()
            screenFields.IsWeekFilterCheckBox.ControlPermissions.ApplyPermissionType()
            screenFields.IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            ' Event suppression is on only while the cache items and grid are reset. It is
            ' switched off before Refresh, so Refresh runs with events live.
            WFSV.IsSuppressEvents = True
            ' clear out the cache item
            FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ReportTypeID_CACHEITEM = Nothing
            ' clear out the cache item
            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            ' Runs while IsInitialised is still False, so Refresh always refreshes the main
            ' filters on this call.
            Refresh()

            ' now ready to perform a screen refresh
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' Refresh ScreenWindow
        ''' Perform screen data refresh if required
        ''' Show/hide screen forms
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' clear out the cache items if required (ie filter fields changed or the data binder is dirty)
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' populate the filter cache items before displaying them
                    _dataBinder.RefreshMainFilters()
                End If

                ' Content shows only when the filters are valid and IsFilterButtonClicked is True.
                ' Invalid filters hide the content and reselect the default tab.
                If _dataBinder.Filters_IsValid() Then

                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                Else
                    IsContentShowing = False

                    Fields.Tabs.SelectDefaultTab(False)
                End If

                SetContentPanelVisibility(IsContentShowing)

                'reset screen actions for Modes and permissions
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            'populate grid
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                'set scroll bar position in Filter Panel to top
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                'if used immediately after the screen is displayed this will display the cursor in the first control
                SelectInitialControl()

                'set refresh Menu Items Counts on Main Form after screen is built
                'set - in CacheSkims_Cache_ItemChanged (when it changes), in the Workspace screen (when it is clicked)
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. In every other case it is expanded, and the visibility flag is
                ' passed either way.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()
            Catch ds As GALROREN.Common.Structures.ScreenDataException
                MyBase.SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage)
            Catch ex As Exception
                MyBase.SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, a critical error is reported here only when IsNotValidation
                ' is also True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Needs Initialise to have created _view first.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Focuses InitialControl when one is set. Otherwise focus goes to the first filter after
        ''' the collapse button.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Recursive: each call adds one to currentIndex and skips controls whose TabStop is False.
        ''' With the defaults, the first call uses index 1. If controls 1 to 50 all lack TabStop,
        ''' the 51st call exceeds the limit and returns Nothing. It also returns Nothing when the
        ''' content panel has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            ' CHECK NEXT CONTROL
            Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            End If

            Return nextControl
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Unlike GetNextControl, this uses the framework's own selection with tab-stop-only,
            ' nested and wrap set, so it wraps around the content panel instead of stopping.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Searches forward from the collapse button inside the expanded filter panel, so the
            ' first tab-stop control after that button receives focus, wrapping if needed.
            DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Shows or hides the content panel held by the main form's dock, and does nothing if that
        ''' panel is not found. The collapse-filter button is enabled only while content is visible;
        ''' otherwise it is set to AccessDenied.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If Not contentPanel Is Nothing Then
                    contentPanel.Visible = isVisible

                    ' toggle Enabling the Collapse Filter button
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub
    End Class
End Namespace
