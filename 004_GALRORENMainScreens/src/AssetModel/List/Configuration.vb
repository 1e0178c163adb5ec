' Runs the Asset Models list screen. Initialise checks the screen-level permission, then builds
' the fields, data binder, business logic, controller and view once, passing this object to each
' so they all share it. ShowScreen clears cached filter and grid items and empties the grid, then
' calls Refresh and marks the screen initialised. Refresh reloads filters when needed, decides
' whether the content panel shows, refreshes the grid tab, state and focus, and collapses or
' expands the filter panel. Failures in Initialise and Refresh are recorded with SetAbortAndClose
' and then reported to the main form's ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Appearance
Imports RalnoRo.WinForms.Security

Namespace AssetModel.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
        ''' <summary>
        ''' Each helper below is created in Initialise only while it is still Nothing, so later
        ''' Initialise calls reuse the same instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Refresh copies this flag into IsContentShowing when the filters are valid, so content
        ''' stays hidden until the flag is set; a spawn with a visible filter value sets it.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Declared without a type, so it is Object and the calls made on it elsewhere are late
        ''' bound; the content panel is looked up by id on every read.
        ''' </summary>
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
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            ' Do any pre processing or setting up of variables # Base

            Me.SpawnParameters = spawnParameters

            ' Resets the initialised and abort state so a repeated Initialise starts fresh;
            ' ShowScreen sets IsInitialised back to True after its first Refresh.
            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "AssetModel.List"
            ScreenTitle = "Asset Models"

            ' Apply ScreenLevel permissions
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Data Admin", False) = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Data Admin"} Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must come after Fields and BusinessLogic, because its constructor
                ' reads both to attach the event handlers.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()
            Catch sde As ScreenDataException
                SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' ClearAbortAndClose ran earlier, so this reports only an abort raised inside this
                ' Try.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Each listed control applies its own permission settings, with no conditions in this
        ''' method.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ExportToExcelButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
                .AssetModelNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SmartMeterGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HazardGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub


        Public Overrides Sub ShowScreen()
            ' Drawing suspended here is resumed by the Finally block in Refresh, which this method
            ' calls below.
            Fields.Tabs.SuspendDrawing()

            ' The suppress flag stays on while the cached items are set to Nothing and the grid is
            ' cleared, and is turned off before Refresh runs.
            WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Grid_DATA.AssetTypeID_CACHEITEM = Nothing
            Grid_DATA.SmartMeterGroupID_CACHEITEM = Nothing
            Grid_DATA.HazardGroupID_CACHEITEM = Nothing

            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()

            ' Set only after the first Refresh, so that Refresh sees IsInitialised False, which
            ' forces RefreshMainFilters and hides the content unless there is a spawn call value.
            IsInitialised = True
        End Sub


        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Filters are reloaded on the first show, when the binder is dirty, or when the
                ' filter panel data fails validation against Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Example: opened with no spawn call value and not yet initialised gives Not False
                ' AndAlso Not False, which is True, so the content is hidden and the default tab
                ' is selected. Otherwise, visibility follows IsFilterButtonClicked.
                If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                ' Besides showing or hiding the panel, this changes the permission of the filter
                ' collapse button.
                SetContentPanelVisibility(IsContentShowing)

                Dim _selectedTab = Fields.Tabs.SelectedTab

                ' Only the Grid tab is handled. Grid data is reloaded only while content is
                ' showing, but its control permissions are refreshed either way.
                Select Case _selectedTab
                    Case "Grid"     'Grid Screen
                        If IsContentShowing = True Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        ' The grid refresh can set the abort flag; leaving here skips the
                        ' remaining steps, but the Finally block still resumes drawing and reports
                        ' the error.
                        If IsAbortAndClose Then Exit Sub

                        _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.SelectionChanged, Nothing)
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is on;
                ' otherwise it is expanded, with the content visibility passed through.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch sde As ScreenDataException
                SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                Fields.Tabs.ResumeDrawing()

                ' On abort, the dirty flag is cleared and grid permissions are reset before the
                ' critical error is raised, but only when IsNotValidation is True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.SelectionChanged, Nothing)
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' _view exists only after Initialise got past the permission check.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub


        Public Overrides Sub SelectNext()
            ' The guards cover the case where Initialise exited before Fields was created.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub


        ''' <summary>
        ''' Focus goes to InitialControl when one is set, otherwise to the first control after the
        ''' filter collapse button.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Skips controls that are not tab stops by recursing. currentIndex is raised before the
        ''' check, so with the default limit of 50 the first call is at index 1 and the call at
        ''' index 51 returns Nothing, which allows at most 50 lookups. Nothing is also returned when
        ''' the screen has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            ' Check if the current Index is the limit and end of recursion
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            ' Get the next control
            Dim _ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            ' If the new control is not a tab stop then recursion using the current control to find the next tab stop control
            If _ctl IsNot Nothing AndAlso Not _ctl.TabStop Then
                ' Recursion - if the current control is not a tab stop the find the next
                Return GetNextControl(_ctl, isForward, currentIndex, limit)
            Else
                Return _ctl
            End If
        End Function


        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Only tab stops are visited, nested children are included, and the search wraps at
            ' the ends.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub


        Friend Sub SelectFirstFilter()
            ' Looks inside the expanded filter panel and moves forward from the collapse button,
            ' with tab stops only, nested controls and wrapping, so focus lands on the first
            ' filter after it.
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub


        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            ' If the panel is not found, neither its visibility nor the collapse button permission
            ' changes.
            Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If contentPanel IsNot Nothing Then
                DirectCast(contentPanel, Control).Visible = isVisible
                ' While no content shows, the collapse button is Access Denied, so the filter
                ' panel cannot be collapsed over an empty screen.
                If isVisible Then
                    Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Modifiable
                Else
                    Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
            End If
        End Sub
    End Class


End Namespace
