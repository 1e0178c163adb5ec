Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_RepatAssetDispatchDestruction.List

    ''' <summary>
    ''' Screen configuration that owns the fields, data binder, business logic, controller and view.
    ''' It also drives initialise, show and refresh.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Starts True, so the first Refresh with valid filters shows the grid without a Filter
        ''' click.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters

#Region "Fields"

#Region "Screen"

        ''' <summary>
        ''' .ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property

#End Region

#Region "Business Logic"

        ''' <summary>
        ''' Friend get property to allow test projects to access the Business Logic.
        ''' </summary>
        ''' <value>The Business Logic class.</value>
        ''' <returns>The Business Logic class.</returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

#End Region

#Region "Data Binder"

        ''' <summary>
        ''' The Data Binder, in charge of populating the fields with data.
        ''' </summary>
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

#End Region

#Region "Fields"

        ''' <summary>
        ''' Readonly Access to the Typed Fields
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' True when the active control of the screen is the Cancel button.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Initialise the parameters of the configuration class:
        ''' - IsAbortAndClose 
        ''' - Control Caches
        ''' - Security Groups
        ''' - Screen Databinding
        ''' - Screen Disposal
        ''' - IsDirty
        ''' Called from CreateResultsScreen() in ScreenProcessor.vb
        ''' </summary>
        ''' <param name="spawnParameters">Spawn parameters data structure (custom class)</param>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            IsInitialised = False

            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_RepatAssetDispatchDestruction.List"
            ScreenTitle = "Repat Assets (Dispatch and Destruction Approval)"

            ' The permission check runs before any fields or handlers are created. On denial,
            ' nothing is built.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Repatriation", False) = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Asset Repatriation"} Security Group", "You do not have permission to access to this screen", NameOf(Initialise))
                Exit Sub
            End If

            Try

                ' Each part is created only once, so a second Initialise keeps the existing
                ' instances and their handlers. Controller must come after Fields and
                ' BusinessLogic because its constructor attaches handlers to both.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' The default tab is chosen before the view is initialised.
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Apply initial permissions - occurs before the Screen is displayed.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .CompositeOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With


        End Sub

        ''' <summary>
        ''' Show the Screen.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ShowScreen()
            'so grid doesn't bind to the grid until the screen size is determined
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed only while the filter cache, grid cache and grid rows are
            ' cleared.
            WFSV.IsSuppressEvents = True

            'make sure the filter panel gets reloaded.
            FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            'make sure the filter panel gets reloaded.
            Refresh()

            ' Set only after the first Refresh, so that refresh loads filters and grid
            ' unconditionally. That refresh is also the only one where spawn values can force the
            ' content to show.
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' Refresh the Screen.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Refresh()
            Try

                Fields.Tabs.SuspendDrawing()

                ' Filters are reloaded on first load, when the binder is dirty, or when the cached
                ' filter data is invalid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters always hide the content and return to the default tab, whatever
                ' IsFilterButtonClicked holds.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' On first load, spawn values in visible filters count as a Filter click, so
                    ' the grid shows straight away.
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the Grid tab has data to refresh. Any other selected tab skips this step.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        ' If the grid refresh aborted, the remaining steps are skipped and the
                        ' Finally block reports the error.
                        If IsAbortAndClose Then Exit Sub
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The panel auto-collapses only when results are showing. Otherwise it stays
                ' expanded for entering filters.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                Fields.Tabs.ResumeDrawing()
                ' The critical error is shown only when IsNotValidation also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Get the Screen View from the Configuration.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' Key Down.
        ''' </summary>
        ''' <param name="key">A KeyEventArgs containing the event data.</param>
        ''' <remarks>This event will be raised if the form has the KeyPreview property set to true and 
        ''' a control on the form has received as keydown event.</remarks>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Select the Next Tab.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub SelectNext()
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

            Fields.Tabs.SelectNext()
        End Sub

        ''' <summary>
        ''' Select the Previous Tab.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub SelectPrevious()
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

            Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Select the Initial Control when the screen is displayed.
        ''' </summary>
        ''' <remarks>InitialControl property is set by clicking a menu item context button.</remarks>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.[Select]()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Get the Next Control on a Screen.
        ''' </summary>
        ''' <param name="currentControl">The current control.</param>
        ''' <param name="isForward">True to select the next control; false for the previous control.</param>
        ''' <param name="currentIndex">The current index.</param>
        ''' <param name="limit">The maximum number of controls.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' currentIndex counts hops between controls. With the default limit of 50, the 51st
            ' call returns Nothing, which ends the search when no tab stop is reached.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim ctl As Control

            ctl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

            If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
                'keep jumping until we find the next tabstop - tail recursion
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            End If

            Return ctl
        End Function

        ''' <summary>
        ''' Update the Active Control:
        ''' - If the IsForward parameter is True, then select the control with a higher TabIndex value, or select the first control.
        ''' - If the IsForward parameter is False, then select the control with a lower TabIndex value, or select the last control.
        ''' </summary>
        ''' <param name="currentControl">Control.</param>
        ''' <param name="isForward">Boolean.</param>
        ''' <remarks></remarks>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' wrap:=True makes forward movement from the last tab stop return to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Select the First Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub SelectFirstFilter()
            ' The search starts after the collapse button, so focus lands on the first tab stop
            ' that follows it in the expanded filter panel.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

        End Sub

        ''' <summary>
        ''' Set Content Panel Visibility.
        ''' </summary>
        ''' <param name="isVisible"></param>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)

            With Fields
                Dim layoutPanel As Layout.Panels.LayoutPanel = MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                ' If the content panel is not docked, neither its visibility nor the collapse
                ' button changes.
                If layoutPanel IsNot Nothing Then
                    layoutPanel.Visible = isVisible

                    ' The collapse button is enabled only while the content panel is visible.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                End If
            End With
        End Sub


    End Class

End Namespace
