Imports RalnoRo.WinForms.Constants.Permission
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common.Helpers

Namespace Stocktake.List
''' <summary>
''' Screen setup of the stocktake list, written after StockLocation_StockLocation.List (the same
''' filter-panel and grid list). It creates the fields, binder, logic, controller and view once.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Members "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _IsFilterButtonClicked As Boolean
    Private _SpawnParameters As SpawnParameters

#End Region

    ''' <summary>
    ''' Starting True means the first Refresh with valid filters shows content without a Filter
    ''' click; Refresh sets IsContentShowing from this flag.
    ''' </summary>
    Public Sub New()
        Me.IsFilterButtonClicked = True
    End Sub

#Region " Properties "

    Public Property IsFilterButtonClicked As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set(ByVal value As Boolean)
            _IsFilterButtonClicked = value
        End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend ReadOnly Property Screen()
        Get
            ' Looks up the content panel on every access; IsCancelButtonActive and the tab-order
            ' helpers below all work relative to it.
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

    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Checks if the CancelButton is the active control in order to determine if we are cancelling or saving
    ''' </summary>
    ''' <returns>True if the CancelButton is active, otherwise false</returns>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Matches on the control's Name, so the cancel button must keep the name
            ' "CancelButton" for cancel to be told apart from save.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " Configuration.Initialise "

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        ' Stored before the access check because Refresh reads SpawnParameters on the first,
        ' not-yet-initialised pass.
        Me.SpawnParameters = spawnParameters

        ' Clearing these flags makes the next Refresh reload the filters and apply the
        ' spawn-filter rule.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "Stocktake.List"
        Me.ScreenTitle = "Stocktakes"

        ' Check for access denied
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stocktake"), "You do not have permission to access to this screen", "Initialise")
            ' Leaves before Fields, BusinessLogic and the rest are built, so code that runs after
            ' a denial must not assume Fields exists.
            Exit Sub
        End If

        Try

            'CONFIGURATION INIT WORKFLOW
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Controller must be created after Fields and BusinessLogic because its constructor
            ' wires handlers onto both. The Nothing checks also keep a repeat Initialise from
            ' wiring the handlers twice.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()


        Catch ex As GALROREN.Common.Structures.ScreenDataException

            ' ScreenDataException carries its own parameter text and user message; any other
            ' exception falls to the generic abort below.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' Runs on both catch paths, so any failure during initialise is reported as a critical
            ' error.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try


    End Sub

#End Region

#Region " Configuration.ApplyInitialPermissions "

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .AddStocktakeButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()
            .StocktakeRefFilterTextBox.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .StocktakeTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .StocktakeStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region " Configuration.ShowScreen() "

    Public Overrides Sub ShowScreen()

        ' Drawing stays suspended here; Refresh suspends again and resumes at the end of its
        ' normal path.
        Me.Fields.Tabs.SuspendDrawing()

        ' Events are suppressed only while the cached bindings and the grid are reset, so those
        ' resets do not run the screen's change handlers.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        'Reset the bind - stops a possible Sort or visibility issue re keeping DataSource after screen is closed and the ValueMember/DisplayMember arise
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StocktakeTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StocktakeStatusID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing

        'Reset the grid DataSource
        Me.Fields.Grid.Clear()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' Runs while IsInitialised is still False, so Refresh reloads the filters and checks the
        ' spawn filter value before the screen is marked initialised.
        Refresh()

        Me.IsInitialised = True

    End Sub

#End Region

#Region " Configuration.Refresh() "

    Public Overrides Sub Refresh()
        Try

            Me.Fields.Tabs.SuspendDrawing()

            '------------------------------------------------------------------------------------------------------------------------------
            'Refreshing data from source must only happen:
            '    -	At screen ShowScreen  (and hence Initialise)
            '    -	When a change has been made to the “root” record, so that all screen data needs refreshing
            '    -	When the user explicitly requests a refresh / re-load from source
            '------------------------------------------------------------------------------------------------------------------------------
            'Note: The only time the filters will ever be refreshed is if the screen has never been successfully initialised before (ie. !IsScreenInitialised) - or the databinder is dirty 
            'ie. when the user selects an item from the MRU or if they change a filter after executing a search 
            If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                Me._dataBinder.RefreshMainFilters()
            End If

            If Not Me._dataBinder.Filters_IsValid() Then
                ' With invalid filters the content panel is hidden and the default tab is selected
                ' without loading any data.
                Me.IsContentShowing = False

                Me.Fields.Tabs.SelectDefaultTab(False)

            Else
                If Not Me.IsInitialised Then
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                End If
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            Me.SetContentPanelVisibility(Me.IsContentShowing)

            Select Case Me.Fields.Tabs.SelectedTab

                ' Only the "Grid" tab is handled; any other selected tab skips the grid load and
                ' the permission refresh.
                Case "Grid" ' DEFAULT TABNAME - to improve performance  if 1 tab then do it like the Product screen
                    If Me.IsContentShowing Then
                        'The user must only be able to enter data in here after clicking “Search” 
                        Me.BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    ' If the grid load aborted the screen, the steps below are skipped and the
                    ' Finally block does the cleanup.
                    If Me.IsAbortAndClose Then Exit Try ' In case refresh messed it up
            End Select

            'Refresh control
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            Me.SelectInitialControl()

            'Refreshes the menu count if the FilterTable was refreshed
            If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            If Me.IsContentShowing Then
                If RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If
            Else
                'When Search button is clicked and there are no errors  
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally

            ' Cleanup runs only for an abort that is not a validation outcome.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then

                Me.DataBinder.IsDirty = False  'Reset to indicate screen is clean
                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

#End Region

#Region " Configuration.GetScreenView() "

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

#End Region

#Region " Configuration.KeyDown() "

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " Configuration.SelectNext() "

    Public Overrides Sub SelectNext()

        ' Fields is Nothing when access was denied during Initialise, so tab navigation must check
        ' for it first.
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()

    End Sub

#End Region

#Region " Configuration.SelectPrevious() "

    Public Overrides Sub SelectPrevious()

        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()

    End Sub

#End Region

#Region " Configuration.SelectInitialControl() "

    Public Overrides Sub SelectInitialControl()

        ' With no InitialControl set, focus falls back to the first filter.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If

    End Sub

#End Region

#Region " Configuration.GetNextControl() "
    ''' <summary>
    ''' Function to cater for screens that allow for a control to be disabled during design screen - it is just removed as part of controlPermission dynamics
    ''' </summary>
    ''' <param name="currentIndex">Counter to control loop restrictions</param>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        ' Skips controls without TabStop by recursing. The count is raised before the check, so
        ' with the default limit of 50 the 51st call returns Nothing instead of looping through a
        ' cycle of non-tab-stop controls.
        currentIndex += 1

        'put restriction on to avoid by mistake an indefinite loop
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        ' Nothing, meaning no further control, is returned as is and ends the recursion.
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then

            Return GetNextControl(nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)

        Else

            Return nextControl

        End If

    End Function

#End Region

#Region "Configuration.SelectNextControl() "

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        ' Wraps from the last tab stop back to the first, so tabbing never leaves the content
        ' panel.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

#End Region

#Region " SelectFirstFilter "

    ''' <summary>
    ''' Utility function to expedite the finding of the first filter
    ''' </summary>
    Friend Sub SelectFirstFilter()
        Dim filterPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
        ' Starting from the collapse button, this focuses the first tab-stop control after it,
        ' wrapping if needed.
        filterPanel.SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

#End Region

#Region " Configuration.SetContentPanelVisibility() "

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Me.Fields

            Dim displayedPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            ' If the content panel is not docked, neither its visibility nor the collapse button
            ' permission changes.
            If displayedPanel IsNot Nothing Then
                displayedPanel.Visible = isVisible
                If isVisible Then
                    ' The collapse button is usable only while content is showing; otherwise there
                    ' is nothing to collapse the filter panel towards.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If

        End With

    End Sub

#End Region

End Class
End Namespace
