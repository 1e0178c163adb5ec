' Configuration for the client price list screen: it checks the user's group permission, builds
' the screen's collaborators and drives showing and refreshing the screen. Initialise creates
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View in that order, each only
' if absent. The order matters because Controller's constructor hooks Fields events to
' BusinessLogic handlers. ShowScreen clears cached filter selections and the grid, then calls
' Refresh. Refresh re-reads filters when needed, decides whether the content panel shows, reloads
' the grid tab and sets the filter panel state. Failures in Initialise or Refresh go through
' SetAbortAndClose and are reported with MainForm.ScreenCriticalError.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ControlCommands
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Enumerations.Modules
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientPrice.List

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Attributes"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Starts as True, so once filters are valid the content panel shows unless this is set to
    ''' False. Refresh also forces it to True on the first refresh when the spawn parameters carry a
    ''' visible filter value.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As ICustomMethodResult

#End Region

#Region "Properties"

    Public Property IsFilterButtonClicked() As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set(ByVal value As Boolean)
            _IsFilterButtonClicked = value
        End Set
    End Property

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult() As ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(ByVal value As ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so it is Object and calls through it such as ActiveControl are
    ''' resolved at run time. It looks the content panel up by id on every access.
    ''' </summary>
    Friend ReadOnly Property Screen()
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL)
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

    ''' <summary>
    ''' The fields object is held in the base class field _fields and cast here to this screen's
    ''' Fields type.
    ''' </summary>
    Friend ReadOnly Property Fields() As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control on the content panel is named exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return ((Screen.ActiveControl.Name = "CancelButton"))
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Public Methods"
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        ' The cast sits outside the Try, so spawn parameters of another type throw straight to the
        ' caller instead of aborting the screen.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' The initialised and abort flags are reset so a repeat call starts clean; ShowScreen sets
        ' IsInitialised back to True after its first Refresh.
        IsInitialised = False
        ClearAbortAndClose()

        ScreenName = "ClientPrice.List"
        ScreenTitle = "Client Prices"


        ' The permission check runs before any collaborator is built, so on AccessDenied the
        ' method exits with Fields and the others still unset.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Prices") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for {"Client Prices"} Security Group", "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' Each collaborator is created only when absent, so a repeated Initialise reuses the
            ' existing instances and Controller's handlers are attached once.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()

            Me.Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As ScreenDataException
            ' ScreenDataException passes its parameter text and user message through; any other
            ' exception uses the plain overload.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs whether or not an exception was caught, and reports a critical error only when
            ' the abort flag was set.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the permission type of the toolbar buttons, the grid tab and every filter control.
    ''' FilterPanelCollapseButton is not in this list; its modal permission is set by
    ''' SetContentPanelVisibility.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .AddClientPriceButton.ControlPermissions.ApplyPermissionType()
            .AddClientPriceItemButton.ControlPermissions.ApplyPermissionType()
            .ExportToExcelButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()


            .FromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .InvoiceLineTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SmartMeterGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .HazardGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .HasClientPriceItemFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .HasNoClientPriceItemFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    ''' <summary>
    ''' Drawing is suspended and events suppressed while the cached filter items and grid cache are
    ''' cleared, so change handlers do not fire during the reset. Refresh then runs with
    ''' IsInitialised still False, which forces a filter re-read and lets spawn filter values show
    ''' content.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        Me.Fields.Tabs.SuspendDrawing()
        WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()
        ' Events are re-enabled before Refresh, so its filter and grid updates raise events
        ' normally.
        WFSV.IsSuppressEvents = False

        Refresh()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' Filters are re-read when the screen is not yet initialised, the binder is dirty, or
            ' FILTER_PANEL_DATA is invalid against the fields. The first call from ShowScreen
            ' always re-reads, because IsInitialised is False then.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

            ' Invalid filters hide the content and return to the default tab; otherwise visibility
            ' follows IsFilterButtonClicked.
            If Not _dataBinder.Filters_IsValid() Then
                IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab()


            Else
                If IsInitialised = False AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue = True Then
                    IsFilterButtonClicked = True
                End If

                IsContentShowing = IsFilterButtonClicked


            End If

            SetContentPanelVisibility(IsContentShowing)

            ' Only the "Grid" tab has work here; any other selected tab skips the grid reload and
            ' permission refresh.
            Select Case Me.Fields.Tabs.SelectedTab

                Case "Grid"

                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    ' Leaves at once if the grid reload set the abort flag; the Finally block
                    ' still resumes drawing and reports the error.
                    If IsAbortAndClose Then Exit Sub
                    _businessLogic.Grid_RefreshControlPermissions()

            End Select

            'Reset the scollbars on the filter panel. This is to handle the scenario where 
            'the filter panel scrollbar is at the bottom. Moving to a new client where the 
            'scrollbar is at the bottom results in an empty filter panel until the filter is applied.
            'So we are resetting it here.


            ScreenWindow.ScreenPanel.FindPanelById(FILTER_PANEL).ResetScrollbars()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' The panel collapses only when content is showing and the user setting enables
            ' auto-collapse; otherwise it expands.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)

            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)

            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally

            Me.Fields.Tabs.ResumeDrawing()

            ' On abort, the dirty flag is cleared and grid permissions refreshed before the
            ' critical error is reported.
            If IsAbortAndClose AndAlso IsNotValidation Then
                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Grid_RefreshControlPermissions()
                MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' Let the BusinessLogic handle it...

        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()

        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()

        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()

    End Sub

    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If

    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is False.
    ''' currentIndex rises by one per call: from the default 0 with limit 50, calls 1 to 50 look for
    ''' a control and call 51 returns Nothing. It also returns Nothing when the panel has no next
    ''' control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)

        If ctl IsNot Nothing Then
            If ctl.TabStop = False Then
                Return Me.GetNextControl(ctl, isForward, currentIndex, limit)
            Else
                Return ctl
            End If
        End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

        ' The three True arguments restrict the move to tab-stop controls, include nested children
        ' and wrap past the last control.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstFilter()

        ' Starts from the collapse button in the expanded filter panel and moves forward, so focus
        ' lands on the first tab-stop control after that button.
        ScreenWindow.ScreenPanel.FindPanelById(EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

    ''' <summary>
    ''' When the main form's dock has the content panel, this sets its visibility. The collapse
    ''' button's modal permission becomes AllowEditing when the panel is visible and AccessDenied
    ''' when it is hidden. If the panel is not found, neither changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

        With Me.Fields
            Dim layPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CONTENT_PANEL)
            If layPanel Is Nothing = False Then
                layPanel.Visible = isVisible

                If isVisible = True Then

                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowEditing
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If

        End With

    End Sub

#End Region

End Class

End Namespace
