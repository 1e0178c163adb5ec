' Holds the list screen's state and builds its parts. Initialise checks access, then creates
' Fields, DataBinder, BusinessLogic, Controller and View once each. ShowScreen resets caches and
' the grid before the first Refresh. Refresh is the central step: it reloads filters when needed,
' decides from filter validity and IsFilterButtonClicked whether content shows, loads the grid on
' the Grid tab, and sets the filter panel's collapse state. Controller wires control events to
' BusinessLogic, which calls back into Refresh and the focus helpers here.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_ServiceContractReqSummary.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Starts True, so content shows on first display whenever the filters are valid; filter
        ''' combo changes set it False and the Filter action sets it True.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters


        ''' <summary>
        ''' Content panel looked up by id on each access; GetNextControl, SelectNextControl and
        ''' IsCancelButtonActive work inside it.
        ''' </summary>
        Friend ReadOnly Property Screen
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
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)
            SpawnParameters = spawnParams

            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "SalesOrderLine_ServiceContractReqSummary.List"
            ScreenTitle = $"Service Contract Req"

            ' On Access Denied the method exits before any part is created, so Fields and the
            ' others stay Nothing; SelectNext and SelectPrevious guard for that.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contract Req") = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Service Contract Req"} Security Group", $"You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Each part is created only if missing, so a repeated Initialise reuses them and
                ' Controller does not add its handlers twice. Controller must follow Fields and
                ' BusinessLogic because its constructor reads both.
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

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed only while the filter caches, grid cache and grid are cleared.
            ' IsInitialised is set only after Refresh, so Refresh takes its first-time path:
            ' filters reload and spawn filter values can force content to show.
            WFSV.IsSuppressEvents = True
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Filters reload on first display, when the binder is dirty or when the cached
                ' filter data is no longer valid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                If Not _dataBinder.Filters_IsValid Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab()
                Else
                    ' Example: opened from another screen with a visible filter value, the first
                    ' Refresh sets the flag and shows content. After the user changes a combo the
                    ' flag is False, so later Refreshes keep content hidden until Filter runs.
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If


                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' The grid loads only on the Grid tab and only while content shows; an abort
                ' during that load leaves Refresh early, before focus and panel layout are
                ' updated.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then Exit Sub
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content shows and the auto-collapse setting
                ' is on; otherwise it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike the other handlers, a critical error is reported only when
                ' IsNotValidation is also True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            BusinessLogic.KeyDown(key)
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
        ''' Walks tab order from currentControl, recursing past controls whose TabStop is False.
        ''' currentIndex counts lookups, so with the default limit of 50 at most 50 are made: the
        ''' call where the count reaches 51 returns Nothing. It also returns Nothing when no next
        ''' control exists.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim returnCtrl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If returnCtrl IsNot Nothing AndAlso Not returnCtrl.TabStop Then
                Return GetNextControl(returnCtrl, isForward, currentIndex, limit)
            End If

            Return returnCtrl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this uses the framework's tab-stop-only search, including
            ' nested controls, and wraps at the end.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starting from the collapse button, focus lands on the first tab stop after it in the
            ' expanded filter panel, wrapping if needed.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Does nothing if the content panel is not found; otherwise the collapse button is shown
        ''' only while content is visible.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim contentPanel As LayoutPanel = MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If contentPanel IsNot Nothing Then
                    contentPanel.Visible = isVisible
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End If
            End With
        End Sub

    End Class

    ''' <summary>
    ''' Wires control events to BusinessLogic handlers once, when Configuration.Initialise creates
    ''' it. Enter in either filter combo runs FilterButton_Click, the same as the Filter button.
    ''' </summary>
    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click


                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub
    End Class

End Namespace
