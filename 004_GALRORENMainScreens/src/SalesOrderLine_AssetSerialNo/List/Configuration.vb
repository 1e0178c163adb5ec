' Sets up and drives the list screen. Initialise checks access and creates the fields, data
' binder, business logic, controller and view. ShowScreen clears the grid and runs the first
' Refresh. Refresh reloads filters when needed and shows results only if the filters are valid and
' IsFilterButtonClicked is set. It then refreshes the Grid tab and expands or collapses the filter
' panel. IsInitialised stays False until that first Refresh finishes, so the first pass forces
' reloads and can honour a spawn filter value.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_AssetSerialNo.List

    Public Class Configuration
        Inherits WinForms.Base.Configuration

        Private _view As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.View
        Private _dataBinder As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.DataBinder
        Private _businessLogic As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.BusinessLogic
        Private _controller As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.Controller
        ''' <summary>
        ''' The True default survives the first Refresh, because the filter text handler clears it
        ''' only once IsInitialised is set. A screen opened with valid filters therefore shows its
        ''' results straight away.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True   '<---- ensures when spawned filter Call contains a value spawn calls work

        Public Property SpawnParameters As SpawnParameters

        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' here we check if the ActiveControl is the cancel button.
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Sub New()
        End Sub

        Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' IsInitialised and the abort state are reset so that the next Refresh again runs as a
            ' first pass.
            Me.SpawnParameters = spawnParams
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_AssetSerialNo.List"
            ScreenTitle = "Consignment Order Lines"

            ' Access is checked before any part is created, so a denied user leaves Fields as
            ' Nothing.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Order List") = WinForms.Security.PermissionType.Invisible Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Order List"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Each part is created once and kept across later Initialise calls, so the
                ' Controller never adds its handlers twice. Fields and BusinessLogic must exist
                ' before the Controller, because its constructor reads both.
                If _fields Is Nothing Then
                    _fields = New GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.Fields(Me)
                End If
                If _dataBinder Is Nothing Then
                    _dataBinder = New GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.BusinessLogic(Me)
                End If
                If _controller Is Nothing Then
                    _controller = New GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.View(Me)
                End If

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True
            Grid_DATA.CacheItem = Nothing 'empty the grid when the screen loads
            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False
            Refresh()
            ' IsInitialised is set only after Refresh, so that Refresh treats the screen as new.
            ' It reloads the main filters, may honour a spawn filter value, and reloads the grid
            ' if the Grid tab is selected.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' Filters reload on the first pass, when the binder reports changes, or when
                ' FILTER_PANEL_DATA is not valid for the current fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' For example, a screen spawned with a filter value has valid filters on its first
                ' pass, so the flag is set and results show. Typing later clears the flag, and
                ' Refresh hides results until Filter sets it again. Invalid filters always hide
                ' results and reselect the default tab.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    'set filter called during spawn call, but if your coming from the screen it is false and will force the grid to refresh
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If
                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        ' An abort during the grid refresh returns before the scrollbar, focus,
                        ' menu, filter panel and ResumeDrawing steps. The Finally block still
                        ' handles it.
                        If IsAbortAndClose Then Exit Sub
                    Case Else
                        ' if new enum tab is added remember to add its refresh logic here.
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                SelectInitialControl()
                If Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
                ' The filter panel collapses only when results are showing and auto collapse is
                ' on. In every other case it is expanded, so hidden results always leave the
                ' filters open.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Here the critical error is raised only when IsNotValidation is also true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
            'The Share Screen action Is generic and needs the View object to Set up the view
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Fields is Nothing when access was denied in Initialise, because no part was created.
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
            ' An InitialControl, when set, takes precedence over the first filter.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
                Exit Sub
            End If
            SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' Skips past controls without TabStop in the given direction. Each call increments currentIndex, so with
        ''' limit 50 the search returns Nothing after 50 lookups, which bounds the recursion. A
        ''' Nothing from the screen is returned as it is.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                'Returns the current panel that is displayed
                Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                    Return GetNextControl(nextControl, isForward, currentIndex, limit)
                Else
                    Return nextControl
                End If
            End If
        End Function

        ''' <summary>
        ''' Only tab stops are considered, including those inside nested containers. With wrap on,
        ''' moving past the last one starts again from the first.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            'Selects the currently viewable panel
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts at the collapse button inside the expanded filter panel and moves
            ' forward. Focus lands on the first tab stop after that button, wrapping if needed.
            ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' If the content layout panel is not found, nothing changes. Otherwise the collapse button
        ''' follows the panel's visibility, so it is offered only while results are shown.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                Dim layoutPanel As WinForms.Layout.Panels.LayoutPanel
                layoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
                If layoutPanel IsNot Nothing Then
                    layoutPanel.Visible = isVisible

                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Invisible
                    End If
                End If
            End With
        End Sub

    End Class
End Namespace
