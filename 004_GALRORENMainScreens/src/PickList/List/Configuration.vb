' Drives the "Transfer Lists" screen through its life cycle and its focus handling. Initialise
' checks security and then builds the Fields, DataBinder, BusinessLogic, Controller and View
' collaborators, each given this configuration. ShowScreen clears cached filter selections and the
' grid, then calls Refresh while IsInitialised is still False. Refresh uses that flag, filter
' validity, the spawn parameters and IsFilterButtonClicked to decide whether content shows, then
' loads the grid, state, focus and filter panel. Any exception becomes an abort-and-close that is
' reported as a critical screen error.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports System
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace PickList.List
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration
#Region "Variables"

        ''' <summary>
        ''' These collaborators are created only when still Nothing, so calling Initialise again
        ''' reuses the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Refresh shows content, once filters are valid and the first-show check passes, only when
        ''' this is True. A spawn that carries a visible-filter value sets it.
        ''' </summary>
        Public Property IsFilterButtonClicked() As Boolean = False

#End Region

#Region "Properties"

        Public Property SpawnParameters As SpawnParameters

        Friend ReadOnly Property Screen As Object
            Get
                ' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on the
                ' content panel are resolved late-bound.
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
                ' _fields is inherited and set in Initialise, so this is Nothing until Initialise
                ' gets past the security check.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


#End Region

#Region "Functions"

        Public Overrides Sub Initialise(newSpawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(newSpawnParameters, SpawnParameters)
            ' IsInitialised is reset so the Refresh that follows ShowScreen treats the screen as
            ' freshly shown. Clearing the abort flag first means the Finally check below reflects
            ' only this call.
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "PickList.List"
            ScreenTitle = "Transfer Lists"

            ' check security
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Transfer Lists", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Transfer Lists"), "You do not have permission to access to this screen", NameOf(Initialise))
                Exit Sub
            End If

            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' The default tab is chosen before the view is initialised.
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' The Finally runs on success too. The critical error is raised only if a catch
                ' above, or an earlier step, set the abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                ' Each control applies its own permission type, so a new filter or button needs
                ' its own line here.
                .AddPickListButton.ControlPermissions.ApplyPermissionType()
                .ExportPickListListButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()

                ' Filter Panel
                .FilterPickListStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .PickListRefFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FromLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FromStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ToLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ToStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FilterStockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FilterDispatchPalletStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FilterDeliveryPalletStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            With Fields
                .Tabs.SuspendDrawing()
            End With

            ' The flag stays raised only while cached items and the grid are cleared. It is
            ' lowered before Refresh, so Refresh runs with it off.
            WFSV.IsSuppressEvents = True

            ' Dropping the cached filter selections makes the next filter refresh start without
            ' them.
            FILTER_PANEL_DATA.FilterPickListStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FromLocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ToLocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so Refresh resets super filters and reloads the
            ' main filters. It also hides content unless a spawn call value exists. The flag is
            ' set True only afterwards.
            Me.Refresh()

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                With Fields
                    .Tabs.SuspendDrawing()
                End With

                ' clear the super filters on show screen
                If Not IsInitialised Then
                    BusinessLogic.ResetSuperFilterValues()
                End If

                ' Main filters reload on first show, when the binder is dirty, or when the filter
                ' panel data is not valid for the current fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not PickList.List.FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Example: on first show with no spawn call value, content is hidden and the
                ' default tab is selected. Later, with valid filters, content appears only once
                ' IsFilterButtonClicked is True.
                If Not _dataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the "Grid" tab loads data, and only while content is showing. Exit Sub
                ' skips the remaining steps, but the Finally still resumes drawing.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The panel collapses only when content is showing and auto-collapse is on;
                ' otherwise it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' This resumes the drawing suspended at the top. The Nothing checks matter because
                ' Fields stays Nothing when Initialise was denied access.
                If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.ResumeDrawing()

                ' A critical error is raised only when IsNotValidation is also set.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' This guard keeps tab navigation a no-op before Fields exists.
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
            Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
            Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' With no initial control set, focus falls back to the first filter control.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Gets the next sequential control in the Screen TabOrder control collection
        ''' NOTE: This method is recursive in order to skip over any controls that may be TabStop = False in the TabOrder collection
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' currentIndex counts recursive steps. With the default limit of 50, the 51st step
            ' returns Nothing, so the walk stops even if no control in the chain has TabStop set.
            ' Nothing is also returned when the panel has no next control.
            currentIndex += 1

            If currentIndex > limit Then
                ' Prevent Stack Overflow mishap if ALL Controls are set .TabStop = False
                Return Nothing
            Else
                With Screen
                    Dim ctl As Control = .GetNextControl(ctl:=currentControl, forward:=isForward)

                    If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
                        Return GetNextControl(ctl, isForward, currentIndex, limit)
                    Else
                        Return ctl
                    End If
                End With
            End If
        End Function

        ''' <summary>
        ''' 'Select the next sequential Control in the Screen
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            With Screen
                ' Unlike GetNextControl, this lets the panel skip non-tab-stop controls itself,
                ' and wrap moves from the last control back to the first.
                .SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
            End With
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts from the collapse button, so the first tab-stop control after it
            ' in the expanded filter panel receives focus.
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' If the content panel is not found, neither its visibility nor the collapse
                ' button permission changes.
                Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel IsNot Nothing Then
                    contentPanel.Visible = isVisible
                    If isVisible Then
                        ' The collapse button is writable only while content is visible and
                        ' access-denied otherwise.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

#End Region

    End Class
End Namespace
