' Sets up and drives a list screen for a breakdown of confirmed foreign assets on sales order
' lines. It checks the user's permission, builds the helper objects, and decides on each refresh
' whether the content panel and grid are shown. Initialise must run first: it creates Fields,
' DataBinder, BusinessLogic, Controller and View, and each is handed this object so they share its
' state. ShowScreen then clears cached filter items and the grid and calls Refresh. Refresh
' re-reads filters when needed, shows content only if the filters are valid and the filter button
' flag is set, and reloads the Grid tab. Errors mark the screen for abort and close.
Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _IsFilterButtonClicked As Boolean
        Private _SpawnParameters As SpawnParameters

        Public Sub New()
            ' The flag starts true, so content is shown on the first refresh whose filters are
            ' valid.
            IsFilterButtonClicked = True
        End Sub

        Property IsFilterButtonClicked() As Boolean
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

        Friend ReadOnly Property Screen As Object
            Get
                ' The content panel is resolved on every call rather than cached, and
                ' IsCancelButtonActive, GetNextControl and SelectNextControl all go through it.
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
                ' The lookup is late-bound because Screen is typed Object, and the check compares
                ' the active control's Name only.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Spawn parameters are stored first so that Refresh can read them on the first pass.
            Me.SpawnParameters = spawnParameters
            ' This is cleared here and set again by ShowScreen after the first Refresh, which uses
            ' it to force a filter reload and the spawn-filter check.
            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "SalesOrderLine_ForeignAssetConfirmedBreakdown.List"
            ScreenTitle = "Foreign Assets (Confirmed) Breakdown"

            ' The permission check runs before any helper is built, so a denied user leaves with
            ' no View created.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Foreign Asset Handling", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Foreign Asset Handling"), "You do not have permission to access to this screen")
                Exit Sub       ' Access Denied - user cannot access screen
            End If

            Try
                ' Each helper is created only if it is missing, so calling Initialise again reuses
                ' the existing instances and their state.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' Screen data errors pass their parameter text and user message to the abort,
                ' while other exceptions are passed alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' This runs whether or not an exception was caught, so an abort flagged inside
                ' View.Initialise also raises the critical error.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .OriginatorClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ForeignAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while cached filter items and grid rows are reset, then
            ' re-enabled before Refresh so its work fires events normally.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            Me.Refresh()
            ' This is set only after the first Refresh, so that pass is treated as initial:
            ' filters are reloaded and the spawn filter value is checked.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try
                Fields.Tabs.SuspendDrawing()

                ' Filters are reloaded on the first pass, when the binder reports changes, or when
                ' the current filter panel values fail validation; otherwise the bound filters are
                ' kept.
                If (Not IsInitialised) OrElse _dataBinder.IsDirty OrElse (Not FILTER_PANEL_DATA.IsValid(Fields)) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and return to the default tab, skipping the
                ' content decision. The grid load is then skipped, but the state, focus and panel
                ' steps below still run.
                If Not _dataBinder.Filters_IsValid Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                    GoTo LastLines
                End If

                If Not IsInitialised Then
                    ' On the first pass, a visible filter value supplied by the spawning caller
                    ' forces content to be shown.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If
                End If

                ' For example, valid filters with the flag false leave the content panel hidden.
                IsContentShowing = IsFilterButtonClicked

LastLines:
                SetContentPanelVisibility(IsContentShowing)

                ' Only the Grid tab has refresh work, and its grid loads only while content is
                ' visible. An abort raised during the load ends Refresh early, though Finally
                ' still resumes drawing.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If (Me.IsContentShowing) Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        If IsAbortAndClose Then Exit Sub
                End Select

                ' Reset Scrollbar
                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()
                SelectInitialControl()

                If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel is collapsed only when content is shown and the auto-collapse
                ' setting is on; in every other case it is expanded.
                If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Drawing always resumes here, balancing the SuspendDrawing at the start even
                ' after an early Exit Sub or an exception.
                Fields.Tabs.ResumeDrawing()

                ' Unlike Initialise, the critical error is raised only when IsNotValidation is
                ' also true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            GetScreenView = _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1
            ' Recursion depth is capped by limit, which defaults to 50, and past that cap Nothing
            ' is returned.
            If currentIndex > limit Then Return Nothing
            Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            ' Controls without TabStop are skipped by recursing from them. For example, with the
            ' default limit, 50 consecutive non-tab-stop controls reach call 51, which returns
            ' Nothing.
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            End If
            Return nextControl
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' WinForms picks the next tab-stop control, searching nested children and wrapping at
            ' the end.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts from the collapse button, so focus lands on the first tab-stop
            ' control after it in the expanded filter panel.
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' The content panel is fetched from the main form's dock rather than through
                ' Screen.
                Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                ' If the panel is not found, nothing changes, including the collapse button's
                ' permission.
                If contentPanel IsNot Nothing Then
                    contentPanel.Visible = isVisible

                    ' The collapse button is read-write while content is visible and access-denied
                    ' while it is hidden.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

    End Class

End Namespace
