Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace ClientPriceReview_FullList.List

    ''' <summary>
    ''' Screen configuration for the price review list. Initialise builds its parts, ShowScreen
    ''' clears cached filter state, and Refresh rebinds filters and decides whether the grid content
    ''' is shown.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Starts as True, so the grid is shown on the first Refresh whose filters are valid,
        ''' without the Filter button being pressed.
        ''' </summary>
        Public Property IsFilterButtonClicked() As Boolean = True
        Public Property SpawnParameters() As SpawnParameters

        Friend ReadOnly Property Screen() As Object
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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' The match is by control name only, so any active control named "CancelButton"
                ' makes this True.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Resetting this makes the next Refresh rebind the main filters and honour a visible
            ' filter spawn value again.
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "ClientPriceReview_FullList.List"
            ScreenTitle = "Price Reviews"

            'Check if user has permission to access to the screen
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Price Review") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' A denied user never gets Fields, DataBinder or the other parts built, so nothing
                ' below runs for them.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Price Review"), "You do not have permission to access to this screen")

            Else
                Try
                    ' Fields comes first because the other parts are given this configuration and
                    ' can reach Fields through it. The Nothing checks mean a repeat Initialise
                    ' reuses the existing parts.
                    If _fields Is Nothing Then _fields = New Fields(Me)
                    If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                    If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                    ' Controller attaches handlers to Fields controls that point at BusinessLogic
                    ' methods, so both must exist before it. Because it is created only once,
                    ' handlers are not attached twice.
                    If _controller Is Nothing Then _controller = New Controller(Me)
                    If _view Is Nothing Then _view = New View(Me)

                    Fields.Tabs.SelectDefaultTab(True)

                    _view.Initialise()

                Catch dataException As Common.Structures.ScreenDataException
                    SetAbortAndClose(dataException, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)

                Catch ex As Exception
                    SetAbortAndClose(ex)

                Finally
                    ' This runs after either catch, so both kinds of failure are escalated the
                    ' same way.
                    If IsAbortAndClose Then
                        MainForm.ScreenCriticalError(Me)
                    End If
                End Try
            End If
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .GridTab.ControlPermissions.ApplyPermissionType()                           'This tab is always enabled

                .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterClientPriceReviewStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LastPriceReviewFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .LastPriceReviewToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .NextPriceReviewDueFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .NextPriceReviewDueToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            '****************************************************************************************************************************************************************************************
            '***** Use the BusinesssLogic to populate any data needed immediately after the screen is drawn.  This is executed BEFORE; all BEFOREFIELD and AFTERFIELD entries and any commands. *****
            '****************************************************************************************************************************************************************************************
            Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True                                'Suppress firing of TextChanged and SelectedFormatChanged events, or SelectedFontChanged events, if any, in filter textboxes and SelectionFormats dropdowns
            ' These are cleared while events are suppressed, so clearing them does not fire the
            ' filter change handlers.
            FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterClientPriceReviewStatusID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False                               'Permit the firing of ALL events during the rest of this method
            ' Refresh runs while IsInitialised is still False, so it rebinds the filters.
            ' IsInitialised becomes True only after that first Refresh.
            Refresh()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            '*******************************************************************************************************************************************************************************
            '***** Use the BusinessLogic to populate any data needed to refresh the screen.  This is executed AFTER; all BEFOREFIELD and AFTERFIELD entries and any filter commands. *****
            '*******************************************************************************************************************************************************************************
            Try
                Fields.Tabs.SuspendDrawing()

                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then         'If screen not yet refreshed or lost initialisation or the filter PKs are not valid then, in either case, rebind filter data cache items
                    _dataBinder.RefreshMainFilters()
                End If

                If Not _dataBinder.Filters_IsValid() Then
                    ' With invalid filters the content is always hidden, whatever
                    ' IsFilterButtonClicked holds.
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab()                                                                          'NOTE: This does things like disable the Detail and List TabPage's
                Else
                    ' Only on the first Refresh can a visible filter value passed at spawn force
                    ' the content to show.
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If
                    IsContentShowing = IsFilterButtonClicked
                End If
                SetContentPanelVisibility(IsContentShowing)

                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        ' If the grid refresh flagged an abort, the remaining steps are skipped.
                        ' The Finally block still decides whether to raise a critical error.
                        If IsAbortAndClose Then Exit Sub

                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()       'To ensure that the Filter panel scrollbar updates when the number of filter fields varies (this was required for Display Issue Register screen
                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The panel collapses only when content is showing and auto-collapse is on.
                ' Otherwise it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()

            Catch dataException As Common.Structures.ScreenDataException
                SetAbortAndClose(dataException, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' An abort flagged as validation is not escalated to a critical error.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            '=============================================================================================================================================================
            '= Handles all keyDown operations.  If any part of the screen, or its controls, needs to return a key code or stop the message from bubbling up, set these   =
            '= in the Key parameter.  If the method handles the key on the control, for example a Text Box, set the Key parameter's Handled property to stop the message, =
            '= before any other handlers have processed the message.                                                                                                     =
            '= If the screen is showing a modal dialog, it will not receive any key down messages.                                                                       =
            '=============================================================================================================================================================
            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectNext()
            '========================================================================================================================================================
            '= This code is executed when keyboard navigation triggers screen navigation (for example, EDIT vs AUTOEDIT vs non-enterable control). Only put code  =
            '= to select the next Tab in tab control etc.                                                                                                           =
            '= Any client-related functionality MUST be added to SelectNext in the Client BusinessLogic region.                                                    =
            '========================================================================================================================================================
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            '===========================================================================================================================================================
            '= This code is executed when keyboard re-navigation triggers screen re-navigation (for example, EDIT vs AUTOEDIT vs non-enterable control). Only put code =
            '= to select the previous Tab in tab control etc.                                                                                                          =
            '= Any client-related functionality MUST be added to SelectPrevious in the Client BusinessLogic region.                                                   =
            '===========================================================================================================================================================
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' A set InitialControl takes precedence over the first filter.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Skips controls whose TabStop is False by recursing. currentIndex counts the lookups:
        ''' with the default limit of 50, the 51st call returns Nothing instead of recursing
        ''' further.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            'Test to see if a control has a TabStop property to allow us to use the GetNextControl functionality that looks for all controls that can be navigated to, and allows us to simply skip ones that have Tabstop = False
            currentIndex = currentIndex + 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                    Return GetNextControl(nextControl, isForward, currentIndex, limit)
                Else
                    Return nextControl
                End If
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' wrap is True, so moving past the last tab stop continues from the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starting from the collapse button, this selects the next tab-stop control in the
            ' expanded filter panel.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim layoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                ' If the content panel is not found, neither its visibility nor the collapse
                ' button's permission changes.
                If layoutPanel IsNot Nothing Then
                    DirectCast(layoutPanel, Control).Visible = isVisible

                    If isVisible Then
                        ' IsVisible is checked on setting ModalPermissionType in Infra. If you forcefully enable controls after this setter, they will always be hidden
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        ' IsVisible is checked on setting ModalPermissionType in Infra. If you forcefully disable controls after this setter, they will always be shown
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub
    End Class

End Namespace
