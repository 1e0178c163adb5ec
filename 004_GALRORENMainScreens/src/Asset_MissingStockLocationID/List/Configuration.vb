' Drives one list screen with a filter panel and a grid tab. Initialise checks access and builds
' the Fields, DataBinder, BusinessLogic, Controller and View helpers, which all share this object.
' ShowScreen resets cached filter data and then calls Refresh. Refresh reloads filters when
' needed, decides whether the content panel shows, fills the grid through BusinessLogic, then sets
' focus and whether the filter panel is collapsed. IsInitialised and IsFilterButtonClicked carry
' state between calls, so Initialise must run before ShowScreen, and ShowScreen before later
' refreshes.
Imports RalnoRo.WinForms.Controls

Namespace Asset_MissingStockLocationID.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Public so other code can set it. While it is False, Refresh keeps the content panel
        ''' hidden even with valid filters; a spawn value with a visible filter forces it to True.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False

        Private _SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Initialise stores the incoming ISpawnParameters here. Refresh reads HasSpawnCallValue
        ''' and HasVisibleFilterSpawnCallValue from it, so it must be set before the first Refresh.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        ''' <summary>
        ''' Declared without a type, so it is Object and every member used through it, such as
        ''' ActiveControl or GetNextControl, is bound at run time. The content panel is looked up
        ''' again on each access.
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

        ''' <summary>
        ''' Shadows hides the inherited Fields member with this typed one. It returns the instance
        ''' that Initialise creates and is Nothing until then.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control inside the content panel is named exactly
        ''' CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        ''' <summary>
        ''' Calls ClearAbortAndClose and clears IsInitialised first, so a repeated call does not
        ''' inherit an earlier abort or a finished initialisation.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False

            ClearAbortAndClose()

            ScreenName = "Asset_MissingStockLocationID.List"
            ScreenTitle = "Uncaged Assets"

            ' Access Denied checking
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Uncaged Assets", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Uncaged Assets"), "You do not have permission to access to this screen", "Initialise")
                ' Leaving here skips the Try below, so no helpers are built and the Finally
                ' escalation does not run on this path.
                Exit Sub
            End If

            Try
                ' Each helper is created only once, so calling Initialise again keeps the existing
                ' objects and does not wire Controller's handlers twice. Order matters: Controller
                ' reads Fields and BusinessLogic in its constructor, so both must exist before it.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' When we are first initialising the screen we want to ensure the tab control selects the defualt tab, i.e. the first tab
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()
            Catch e As Common.Structures.ScreenDataException
                ' ScreenDataException is caught before the general Exception because it carries
                ' parameter text and a user-facing message, which are passed on.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch e As Exception
                SetAbortAndClose(e)
            Finally
                ' Any failure recorded above is escalated to the main form, which receives this
                ' screen.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to the export button, the grid tab and each
        ''' filter input. The filter panel's own buttons are not in this list; the collapse button's
        ''' access is set by SetContentPanelVisibility instead.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .LastProcessedDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .LastProcessedDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .LastProcessedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' STEP 1 - RE-INITIALISE THE SCREEN OBJECTS
            ' THIS ROUTINE CLEARS ALL SCREEN OBJECTS TO THEIR DEFAULT STATE
            Fields.Tabs.SuspendDrawing()  ' This suppresses all drawing functions to the screen to avoid flicker effects

            ' Events are suppressed around the resets so that clearing the cache items and the
            ' grid does not fire the SelectedValueChanged and other handlers wired by Controller.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True ' This disables all control events - must remember to set "SuppressEvent  = FALSE"
            ' Every filter cache item and the grid cache are cleared, so nothing from an earlier
            ' showing is kept.
            FILTER_PANEL_DATA.LastProcessedByUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False ' This enables all control events

            ' Refresh runs while IsInitialised is still False. It therefore reloads the main
            ' filters and leaves the content panel hidden unless the spawn parameters carry a call
            ' value; only then is the screen marked initialised.
            Refresh()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' STEP 1 - REFRESH THE REQUIRED DATA FROM THE DATABASE
                Fields.Tabs.SuspendDrawing() ' This suppresses all drawing functions to the screen to avoid flicker effects

                ' If the screen is not initialised then refresh the main required data else refresh the refreshable data only
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' Reached on the first refresh, when the binder reports IsDirty, or when
                    ' FILTER_PANEL_DATA no longer validates against Fields.
                    _dataBinder.RefreshMainFilters()
                End If

                ' STEP 2 - REFRESH CONTENT PANEL
                If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    ' Worked case: on a first showing with no spawn call value, IsInitialised is
                    ' False and HasSpawnCallValue is False. The content therefore stays hidden and
                    ' the default tab is selected, even when the filters are valid.
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True
                    ' Example: after initialisation with valid filters, a spawn value with a
                    ' visible filter sets the flag, so content shows. Otherwise content shows only
                    ' if IsFilterButtonClicked was already True.
                    IsContentShowing = IsFilterButtonClicked
                End If

                ' STEP 3 - SET INITIAL PANEL VISIBILITY
                SetContentPanelVisibility(IsContentShowing)

                ' STEP 4 - SET INITIAL DATA
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        ' Exit Sub inside the Try still runs the Finally block, which reports the
                        ' critical error when IsNotValidation is also set.
                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                ' STEP 5 - REFRESH SCREEN STATUS
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
                _businessLogic.RefreshState()

                ' STEP 6 - SELECT INITIAL CONTROL
                SelectInitialControl()

                If Common.Helpers.APSV.IsRefreshMenuCount Then
                    ' STEP 7 - RE-LOAD THE MENU ITEMS TO SHOW/HIDE POPULATED ITEMS
                    MainForm.RefreshMenuItems()
                End If

                ' STEP 7 - EXPAND ANT CONTENT PANEL ONLY
                If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    ' The filter panel is collapsed only when content is showing and the global
                    ' auto-collapse setting is on. In every other case it is expanded.
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()
            Catch e As Common.Structures.ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch e As Exception
                SetAbortAndClose(e)
            Finally
                ' Unlike Initialise, escalation here also requires IsNotValidation.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Depends on Initialise having created the View; before that, _view is Nothing.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            ' Keyboard handling for the whole screen is left to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards against calls that arrive before Initialise has created Fields, such as after
            ' the access-denied exit.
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
            ' Falls back to the first filter when no initial control is set. Focus followed by
            ' Select puts the caret in the chosen control.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is
        ''' False. It returns the first tab stop found, or Nothing at the end of the order. Each
        ''' call raises currentIndex by one, so with the default limit of 50 the 51st call returns
        ''' Nothing, which bounds the search through a long run of non-tab-stop controls.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim ctlNext As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If ctlNext IsNot Nothing AndAlso ctlNext.TabStop = False Then
                    Return GetNextControl(ctlNext, isForward, currentIndex, limit)
                Else
                    Return ctlNext
                End If
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' Unlike GetNextControl, this lets WinForms pick the next tab stop itself, searching
            ' nested containers and wrapping from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button and moves forward to the next tab stop inside the
            ' expanded filter panel, so focus lands on the first selectable control after that
            ' button.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                ' The panel is taken from the main form's dock rather than from Screen. If it is
                ' not found, neither its visibility nor the collapse button's permission changes.
                Dim ControlPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If ControlPanel IsNot Nothing Then
                    ControlPanel.Visible = isVisible

                    ' The collapse button gets full access only while content is visible and is
                    ' denied otherwise.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

    End Class
End Namespace
