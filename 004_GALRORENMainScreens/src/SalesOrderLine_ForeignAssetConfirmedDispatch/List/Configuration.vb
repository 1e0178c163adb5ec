' Configuration for the foreign asset dispatch and destruction list screen: it builds the screen's
' parts, holds the state they share and runs the refresh cycle. Initialise checks security, then
' creates Fields, DataBinder, BusinessLogic, Controller and View if they do not already exist.
' ShowScreen clears the cached data and the grid, then calls Refresh. Refresh reloads the filters,
' decides from filter validity and IsFilterButtonClicked whether the content panel shows, loads
' the grid tab and expands or collapses the filter panel. BusinessLogic changes
' IsFilterButtonClicked and SpawnParameters and calls back into Refresh and the focus helpers
' here.
Imports System.Windows.Forms
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels

Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List

    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' True by default; with valid filters, Refresh shows the content panel only while this is
        ''' True. The Filter button sets it, while clearing the filters or changing the originator
        ''' combo resets it.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        ''' <summary>
        ''' Parameters the screen was opened with; ClearFilterButton_Click replaces them with an
        ''' empty instance.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters


        ''' <summary>
        ''' The content panel, found by id; the property has no declared type, so calls made on it
        ''' are late bound.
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
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        ''' <summary>
        ''' Without access to FOREIGN_ASSET_HANDLING it reports access denied and returns before any
        ''' part is built, so Fields stays Nothing; SelectNext and SelectPrevious guard against
        ''' that.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As WinForms.Interfaces.ISpawnParameters)
            ' The cast sits outside the Try block, so another ISpawnParameters type raises an
            ' exception here rather than aborting the screen.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' This stays False until ShowScreen's first Refresh completes, so that Refresh reloads
            ' the filters and may honour spawned filter values.
            IsInitialised = False

            ClearAbortAndClose()
            ScreenName = "SalesOrderLine_ForeignAssetConfirmedDispatch.List"
            ScreenTitle = "Foreign Assets (Dispatch and Destruction)"

            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(GALROREN.Common.DAL.Constants.SecurityGroup.FOREIGN_ASSET_HANDLING) = Security.PermissionType.Denied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", GALROREN.Common.DAL.Constants.SecurityGroup.FOREIGN_ASSET_HANDLING))
                Return
            End If

            Try
                ' Each part is built only if missing, so a repeated Initialise reuses them. The
                ' order matters: Controller's constructor attaches handlers through Fields and
                ' BusinessLogic, so both must exist before it.
                If _Fields Is Nothing Then _Fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _Controller Is Nothing Then _Controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()
            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex,,, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .OriginatorClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()

            ' Refresh below runs with IsInitialised still False, so it reloads the filters and,
            ' when content shows, the grid; IsInitialised turns True only after that.
            Settings.WFSV.IsSuppressEvents = True
            FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()
            Settings.WFSV.IsSuppressEvents = False

            Me.Refresh()
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' One refresh cycle, run from ShowScreen and from the filter buttons.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                'refreshing the filters when necessary
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and return to the default tab whatever
                ' IsFilterButtonClicked says.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False

                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' Worked case: the screen is opened with spawn parameters holding a visible
                    ' filter value. IsInitialised is False on the first Refresh, so the flag is
                    ' forced True and the grid shows without pressing Filter.
                    If Not IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked

                End If

                ' This also sets the filter collapse button's modal permission to match the
                ' visibility.
                SetContentPanelVisibility(IsContentShowing)
                'Permissions are audited each time per tab basis when we refresh the grid
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        ' The grid loads only on the Grid tab while content shows. If that load
                        ' set the abort flag, the remaining steps are skipped and the Finally
                        ' block reports the error.
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        If IsAbortAndClose Then Return
                    Case Else
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                Me.SelectInitialControl()

                If Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' With content showing and auto-collapse switched on in the settings, the filter
                ' panel collapses; in every other case it is expanded.
                If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex,,, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' A critical error is raised only when the abort flag is set and IsNotValidation
                ' also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Tab navigation does nothing while Fields or Tabs is Nothing, as after an access-denied
        ''' Initialise.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Focus goes to InitialControl when it is set, otherwise to the first filter.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks in the given direction past controls without a tab stop. It returns Nothing after more than limit
        ''' steps, which is 50 by default, so recursion depth stays bounded.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            ' Counting starts at 1 on the first call, so with a limit of 50 at most 50 lookups run
            ' and the 51st call returns Nothing.
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

                ' A Nothing result ends the walk and is returned as is.
                If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                    Return GetNextControl(nextControl, isForward, currentIndex, limit)
                Else
                    Return nextControl
                End If
            End If
        End Function

        ''' <summary>
        ''' Moves focus to the next tab stop in the content panel, including nested controls and
        ''' wrapping past the last one.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Starting just after the collapse button in the expanded filter panel, focus goes to the
        ''' next tab stop, including nested controls and wrapping if needed.
        ''' </summary>
        Friend Sub SelectFirstFilter()
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Shows or hides the content panel. If the dock has no content panel it returns without
        ''' touching the collapse button. Otherwise the collapse button's modal permission is Normal
        ''' while content shows and Denied while it is hidden.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If layoutPanel Is Nothing Then Return

                layoutPanel.Visible = isVisible
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Normal
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Denied
                End If
            End With
        End Sub
    End Class

End Namespace
