' Sets up and drives a list screen made of a filter panel and a grid. Initialise checks the user's
' permission, then builds Fields, DataBinder, BusinessLogic, Controller and View in that order,
' and finally initialises the View. ShowScreen clears cached filter and grid data and then calls
' Refresh. Refresh works out whether the content panel shows, from filter validity and
' IsFilterButtonClicked, reloads the grid on the Grid tab, and collapses or expands the filter
' panel. Failures in Initialise and Refresh go through SetAbortAndClose, and
' MainForm.ScreenCriticalError reports them when the abort flag is set.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels

Namespace DebitCreditInvoiceLineType.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Variable Declarations "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Decides whether content shows once the filters are valid. The constructor starts it as True,
    ''' and Refresh forces it to True on a first refresh that has spawned filter values.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean
    Private _SpawnParameters As SpawnParameters

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets or sets if the search filter panel is transformed. This variable controls when the transformation occurs.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set(ByVal Value As Boolean)
            _IsFilterButtonClicked = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the spawning parameters for this screen
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal Value As SpawnParameters)
            _SpawnParameters = Value
        End Set
    End Property

    Friend ReadOnly Property Screen As Object
        Get
            ' Looks up the content panel by id. It is returned as Object, so the calls made on it
            ' in this class (ActiveControl, GetNextControl, SelectNextControl) are resolved at run
            ' time.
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
            ' _fields is held by the base class, so it is cast here to this screen's own Fields
            ' type.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        ' Starting as True lets the content show on the first valid refresh without a Filter
        ' button click.
        IsFilterButtonClicked = True
    End Sub

#End Region

#Region " Methods "

#Region " Configuration used in other Modules"

#Region " Screen Actions"

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Resetting IsInitialised makes the next Refresh reload the main filters and apply the
        ' spawned filter values again.
        Me.IsInitialised = False
        ClearAbortAndClose()
        ScreenName = "DebitCreditInvoiceLineType.List"
        ScreenTitle = "Debit & Credit Line Types"

        ' The permission check comes before anything is built, so a denied user leaves the screen
        ' with no components.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen", NameOf(Initialise))
            Exit Sub
        End If

        Try
            ' Bind Fields to Properties
            If _fields Is Nothing Then _fields = New Fields(Me)
            ' The Nothing checks let a repeated Initialise reuse existing components. Controller
            ' must come after Fields and BusinessLogic, because its constructor subscribes
            ' BusinessLogic handlers to Fields controls.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch dataException As ScreenDataException
            SetAbortAndClose(dataException, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)

        Catch exception As Exception
            SetAbortAndClose(exception)

        Finally
            ' Runs whether the abort flag was set by a caught exception or by the access-denied
            ' path before the Try is skipped, but only inside this Try.
            If IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AddDebitCreditInvoiceLineTypeButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
            .InvoiceTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while the cached filter and grid data are cleared, so the clearing
        ' fires no change handlers. IsInitialised is set only after Refresh, so that Refresh still
        ' behaves as a first load.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        Refresh()
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Me.Fields.Tabs.SuspendDrawing()
            ' The main filters are reloaded on first load, when the binder holds unsaved changes,
            ' or when the cached filter data no longer validates against Fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters hide the content and reset the default tab. For example, on a first
            ' Refresh whose spawn parameters carry visible filter values, IsFilterButtonClicked
            ' becomes True, so IsContentShowing is True.
            If Not _dataBinder.Filters_IsValid Then
                IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If

                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            ' Only the Grid tab has refresh work. The grid data is reloaded only when content is
            ' showing, while its permissions are refreshed in both cases.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"

                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    ' Stops before the permission refresh if the grid refresh set the abort flag.
                    ' Finally still resumes drawing and reports the error.
                    If IsAbortAndClose Then Exit Sub
                    _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            SelectInitialControl()
            If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

            ' The filter panel collapses only when content is visible and the user setting asks
            ' for auto-collapse; otherwise it is expanded.
            If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If
        Catch dataException As ScreenDataException
            SetAbortAndClose(dataException, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)

        Catch exception As Exception
            SetAbortAndClose(exception)

        Finally
            Me.Fields.Tabs.ResumeDrawing()
            ' On an abort outside validation, the dirty flag is cleared and the grid permissions
            ' are refreshed before the critical error is raised.
            If IsAbortAndClose AndAlso IsNotValidation Then
                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " Screen control"

    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

#End Region

#End Region

#Region " Configuration methods used in this Module"

#Region " Screen controls"

    ''' <summary>
    ''' Finds the next control, recursively skipping controls whose TabStop is False. The recursion
    ''' always steps forward, whatever isForward was. currentIndex counts the calls: with the
    ''' defaults, the first call makes it 1, so after 50 skipped controls the 51st call returns
    ''' Nothing.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then Return Me.GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)

        Return nextControl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves only among tab-stop controls, looks inside nested containers, and wraps from the
        ' last control back to the first.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Focuses the first tab-stop control after the collapse button inside the expanded filter
        ' panel.
        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' The collapse button gets full access only while content is visible, so the filter panel
    ''' cannot be collapsed over an empty screen. Nothing changes if the content panel is not
    ''' docked.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim contentPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If contentPanel IsNot Nothing Then
                contentPanel.Visible = isVisible

                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub

#End Region

#End Region

#End Region

End Class

End Namespace
