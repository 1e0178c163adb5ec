' Runs the "Needs More Work" list screen. Initialise checks the user's permission for the Assets
' security group, then creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller
' and View helpers, passing each this object so they all reach each other through it. ShowScreen
' suppresses events while it clears the cached filter items and the grid, then calls Refresh.
' Refresh rebuilds the filters when needed, decides whether the content panel shows, refreshes the
' grid tab and the state, and then collapses or expands the filter panel. Exceptions in Initialise
' and Refresh go to SetAbortAndClose and can end in MainForm.ScreenCriticalError. The remaining
' members move keyboard focus through the content and filter panels.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_MoreWorkReq.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Helpers are created only by Initialise, so they stay Nothing until Initialise runs;
        ''' Refresh, GetScreenView and KeyDown dereference them without checks.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#Region "Properties"

        ''' <summary>
        ''' Refresh copies this into IsContentShowing once the filters are valid, so the content
        ''' panel stays hidden until this flag is set.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region "Initialisation"

        ''' <summary>
        ''' Resets IsInitialised and the abort state first, so an instance that is initialised again
        ''' starts clean and its next Refresh rebuilds the main filters.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)

            SpawnParameters = CType(spawnParams, SpawnParameters)

            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_MoreWorkReq.List"
            ScreenTitle = "Needs More Work"

            ' A Deny permission on Assets skips all helper creation, so none of the helpers exist
            ' after this path.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Assets", False) = RalnoRo.WinForms.Security.PermissionType.Deny Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Assets"), "You do not have permission to access to this screen", "Initialise")
            Else
                Try
                    ' Each helper is created only when it is still Nothing, so a second Initialise
                    ' reuses the existing instances and whatever state they hold.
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

                    ' Custom methods are initialised before the default tab is chosen and before
                    ' the view is initialised.
                    _customMethods.Initialise()
                    Fields.Tabs.SelectDefaultTab(True)
                    _view.Initialise()

                Catch de As ScreenDataException
                    ' A ScreenDataException passes its own parameter text and user message to the
                    ' abort; any other exception passes only itself and the method name.
                    SetAbortAndClose(de, de.Message, de.ParameterText, de.UserErrorMessage, , , "Initialise")
                Catch ex As Exception
                    SetAbortAndClose(ex, , , , , , "Initialise")
                Finally
                    ' Finally runs after either catch, so any abort set above is reported to the
                    ' main form as a critical screen error.
                    If IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(Me)
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each action button, the grid tab and every
        ''' filter control.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AddSalesOrderLine_WorkReqButton.ControlPermissions.ApplyPermissionType()
                .ExportToExcelButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()

                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .InStockStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .InStockStockLocationNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CompositeOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CheckedInDateFilterDatePicker.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region "Overriden Methods"

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the filter cache items, the grid cache item and the grid
            ' are cleared, so the resets do not trigger change handlers; they are turned back on
            ' before Refresh.
            Fields.Tabs.SuspendDrawing()

            WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()
            ' IsInitialised is set only after Refresh returns, so the Refresh called from
            ' ShowScreen sees it False and always calls RefreshMainFilters.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try
                Fields.Tabs.SuspendDrawing()

                ' The main filters are rebuilt on the first refresh, when the binder is dirty, or
                ' when the filter panel data fails validation against Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' AndAlso binds tighter than OrElse, so content is hidden when the filters are
                ' invalid, or when there is no spawn call value and the screen is not yet
                ' initialised. For example, a first show with valid filters but no spawn value
                ' hides the content; later refreshes with valid filters follow
                ' IsFilterButtonClicked.
                If Not _dataBinder.Filters_IsValid() OrElse Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' A spawn call with a visible filter value counts as a filter button click, so
                    ' the content shows without the user pressing the button.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the Grid tab has refresh work here. The grid is reloaded only when content
                ' is showing, and an abort exits at once; Finally still runs and reports it.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()
                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on; otherwise it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch de As ScreenDataException
                SetAbortAndClose(de, de.Message, de.ParameterText, de.UserErrorMessage, , , "Refresh")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , , "Refresh")
            Finally
                ' Unlike Initialise, the critical error is reported only when IsNotValidation is
                ' true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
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
        ''' Walks the content panel's tab order and recursively skips controls whose TabStop is
        ''' False. currentIndex counts the steps and limit caps them: with the default of 50, a run
        ''' of more than 50 skipped controls returns Nothing, as does reaching the end of the order.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control

            Dim ctl As Windows.Forms.Control

            currentIndex += 1

            If currentIndex > limit Then
                'never return here
                ctl = Nothing
            Else
                ctl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
                    ctl = GetNextControl(ctl, isForward, currentIndex, limit)
                End If
            End If

            Return ctl

        End Function

        ''' <summary>
        ''' Moves only between tab-stop controls, includes nested containers, and wraps from the
        ''' last control back to the first.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Starts from the collapse button inside the expanded filter panel and moves forward, so
        ''' focus lands on the first tab-stop control after it.
        ''' </summary>
        Friend Sub SelectFirstFilter()
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Windows.Forms.Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Looks up the content panel on the main form's dock, not on this screen's window; if the
        ''' panel is missing, nothing changes. The collapse button's modal permission is Allow only
        ''' while content is visible.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Fields

                Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If panel IsNot Nothing Then

                    CType(panel, Windows.Forms.Control).Visible = isVisible

                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
                    End If

                End If
            End With
        End Sub
        ''' <summary>
        ''' Typed as Object, so the GetNextControl, SelectNextControl and ActiveControl calls on it
        ''' are resolved late, at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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
        ''' Casts the base class's _fields to this screen's Fields type.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' Matches the active control by its Name, so any control named "CancelButton" counts.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

    End Class

End Namespace
