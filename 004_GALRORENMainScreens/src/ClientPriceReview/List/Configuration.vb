' Coordinates the price review history list screen by creating its field, data binder, business
' logic, controller and view objects, each given this configuration, and driving them through
' screen lifecycle calls from the base class. Initialise checks the user's permission before
' building anything, then builds the collaborators and the view. ShowScreen clears cached filter
' and grid data while events are suppressed, then calls Refresh. Refresh reloads filters when
' needed, decides whether the content panel shows, loads the grid tab and collapses or expands the
' filter panel. The remaining members handle keyboard navigation, focus and the content panel's
' visibility.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Validation
Imports GALROREN.Common.Constants.Caches
Imports GALROREN.Common.Constants.ClientPriceReview
Imports GALROREN.Common.Constants.View
Imports GALROREN.Common.Structures

Namespace ClientPriceReview.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"

    ''' <summary>
    ''' Each collaborator is created once in Initialise and reused on later Initialise calls,
    ''' because creation only happens while the field is Nothing.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Properties"

    ''' <summary>
    ''' When the filters are valid, Refresh copies this value into IsContentShowing, so it decides
    ''' whether the grid content is shown.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True

    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Looks up the content panel on every access, so GetNextControl, SelectNextControl and
    ''' IsCancelButtonActive work on whatever panel is current.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Compares by control name, so any active control named "CancelButton" counts.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        ' Cleared so the next Refresh treats the screen as new and always reloads the main
        ' filters.
        Me.IsInitialised = False


        ' Reinitialise the status / error variables
        Me.ClearAbortAndClose()

        ScreenName = "ClientPriceReview.List"
        ScreenTitle = "Price Review History"

        ' Return Access Denied Screen if user does not have permission
        If WFSV.CurrentUser.SecurityContext.GetPermissionType(GALROREN.Common.DAL.Constants.SecurityGroup.CLIENT_PRICE_REVIEW) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", GALROREN.Common.DAL.Constants.SecurityGroup.CLIENT_PRICE_REVIEW), "You do not have permission to access to this screen", NameOf(Initialise))
            Exit Sub
        End If

        Try

            ' Instantiate Classes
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

            ' The default tab is selected before the view initialises, so the view starts from a
            ' known tab.
            Fields.Tabs.SelectDefaultTab()

            _view.Initialise()

        Catch seEx As ScreenDataException

            ' Any failure sets the abort flag, and the Finally block then returns the user to the
            ' main form.
            SetAbortAndClose(seEx, seEx.Message, seEx.ParameterText, seEx.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' If Initialise Fails then return to Main Form 
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            ' Each filter control and the grid tab apply their own permission type, so access is
            ' enforced per control.
            .GridTab.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .PriceReviewFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .PriceReviewToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .NextPriceReviewDueFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .NextPriceReviewDueToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Suppress any data loading events whilst this screen is being initialised
        WFSV.IsSuppressEvents = True

        ' Reset the filters, grid cache and clear the grid
        FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing

        Fields.Grid.Clear()

        ' Stop suppress data loading events
        WFSV.IsSuppressEvents = False


        ' Refresh the Grid, Charts and Forms
        Refresh()

        ' Set initialisation complete
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            ' Refresh Filters. Are any Filters dirty
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Select default tab if filters are invalid
            If Not _dataBinder.Filters_IsValid() Then

                ' Invalid filters hide the content and move back to the default tab, so the grid
                ' is never loaded for them.
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)

            Else


                ' Make sure the main button text starts as Filter
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If

                IsContentShowing = IsFilterButtonClicked

            End If

            ' Set the Content Panel Visibility
            SetContentPanelVisibility(IsContentShowing)

            ' Load the Tab Data
            Select Case Fields.Tabs.SelectedTab

                Case "Grid"

                    ' The grid is only loaded when content is showing. The abort check after it
                    ' stops the rest of the refresh once loading has failed.
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If

                    If IsAbortAndClose Then Exit Sub

            End Select

            ' Reset the scroll position of the filter panel
            ScreenWindow.ScreenPanel.FindPanelById(FILTER_PANEL).ResetScrollbars()

            ' Select the first control
            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' If IsContentShowing and AutoCollapse is set then Collapse the Filter Panel (and Vica vessa)
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                ' Both calls receive IsContentShowing. The panel is collapsed only when content
                ' shows and auto-collapse is on; otherwise it is expanded.
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            ' Resume drawing of the tabs
            Fields.Tabs.ResumeDrawing()

        Catch seEx As ScreenDataException

            SetAbortAndClose(seEx, seEx.Message, seEx.ParameterText, seEx.UserErrorMessage)

        Catch ex As Exception

            ' In the Finally block, an abort returns the user to the main form unless
            ' IsNotValidation is set.
            SetAbortAndClose(ex)

        Finally

            ' If Refresh Fails then return to Main Form 
            If IsAbortAndClose AndAlso Not IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' Add the Panels
        GetScreenView = _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

        ' All key handling is passed to the business logic.
        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

        ' Guards against navigation requests arriving before Initialise has built the fields.
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

    End Sub

    Public Overrides Sub SelectInitialControl()

        ' An explicitly set initial control takes priority. Otherwise focus goes to the first
        ' filter.
        If InitialControl IsNot Nothing Then

            InitialControl.Focus()
            InitialControl.Select()

        Else

            SelectFirstFilter()

        End If

    End Sub

#End Region

#Region "Internal Methods"

    ''' <summary>
    ''' Walks past controls whose TabStop is False by calling itself recursively, counting each step
    ''' in currentIndex. It returns Nothing when the walk exceeds the limit or runs out of controls.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1

        ' With the defaults, the first call raises currentIndex to 1, and the call after 50 steps
        ' returns Nothing once the index reaches 51.
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then

            Return GetNextControl(nextControl, isForward, currentIndex, limit)

        End If


        Return nextControl


    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        ' The three True arguments restrict the search to tab stops, include nested children and
        ' wrap around at the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstFilter()

        ' Selects the first tab stop after the collapse button inside the expanded filter panel,
        ' wrapping if needed.
        ScreenWindow.ScreenPanel.FindPanelById(EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

        With Fields

            Dim layoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CONTENT_PANEL)

            ' If the content panel is not docked, neither visibility nor the collapse button
            ' permission changes.
            If layoutPanel IsNot Nothing Then

                layoutPanel.Visible = isVisible

                ' If Content Panel is visible - allow the user to collapse the Filter Panel
                If isVisible Then

                    ' The collapse button is enabled only while content is visible, so the filter
                    ' panel cannot be hidden while there is no content to show.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

                Else ' Don't allow the user to collapse the panel again

                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied

                End If

            End If

        End With

    End Sub

#End Region

End Class
End Namespace
