' Drives a list screen of stock cages for picking. Initialise checks the user's permission for the
' "Dispatch Order Picking" group and then builds the fields, data binder, business logic,
' controller and view, each of which is handed this configuration. ShowScreen clears cached filter
' and grid data while events are suppressed, then calls Refresh. Refresh re-reads filters when
' needed, shows the content panel only when the filters are valid and the filter-button flag is
' set, and reloads the grid on the Grid tab. It then updates state, focus and the filter panel's
' collapse. Errors in Initialise and Refresh go through SetAbortAndClose, and the main form's
' critical-error handler runs whenever the abort flag ends up set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace DispatchOrderStockLocation_StockCageFull.List

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ' For Filter Panel Filter Button
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters

#Region "Properties"

    ''' <summary>
    ''' Declared without a type, so it returns Object; the cancel check and tab-order helpers call
    ''' into it late-bound.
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

    ''' <summary>
    ''' True when the focused control inside the content panel is named "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean

        Get
            Return Screen.ActiveControl.Name = "CancelButton"

        End Get

    End Property

#End Region

#Region "Initialise"

    ''' <summary>
    ''' Called before ShowScreen. Resetting IsInitialised makes the next Refresh re-read the filters
    ''' and honour spawn parameters as a first run.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        IsInitialised = False

        ' Clears any abort flag left over from an earlier run, so the Finally check below reflects
        ' only this call.
        ClearAbortAndClose()

        ScreenName = "DispatchOrderStockLocation_StockCageFull.List"
        ScreenTitle = "Stock Cages for Picking"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order Picking") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then

            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Order Picking"),
                         "You do not have permission to access to this screen",
                         "Initialise")

        Else

            Try
                ' Each part is created only when it is Nothing, so calling Initialise again reuses
                ' the existing instances and their state.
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

                ' The default tab is selected before the view initialises, so Refresh's Select
                ' Case sees a known tab.
                Fields.Tabs.SelectDefaultTab()

                _view.Initialise()

            Catch ex As ScreenDataException

                SetAbortAndClose(ex,
                 ex.Message,
                 ex.ParameterText,
                 ex.UserErrorMessage,
                 NAME_OF_METHOD:="Initialise")

            Catch ex As Exception

                SetAbortAndClose(ex,
                 NAME_OF_METHOD:="Initialise")

            Finally
                ' Runs whether or not an exception occurred, but reports only when one of the
                ' catches set the abort flag.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End If

    End Sub

#End Region

#Region "Permissions"

    ''' <summary>
    ''' Applies permission types to the export button, the grid tab and the five filter controls;
    ''' other controls are left as they are.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .ExportToExcelButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DispatchOrderPriorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()

        End With 'Fields

    End Sub

#End Region

#Region "ShowScreen"

    Public Overrides Sub ShowScreen()

        ' Drawing stays suspended until Refresh calls ResumeDrawing near its end.
        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed so that clearing cache items and the grid does not fire change
        ' handlers part-way through.
        WFSV.IsSuppressEvents = True

        ' Nulling these cache items forces the filters and grid to reload on the Refresh below
        ' instead of reusing earlier data.
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing
        Grid_DATA.ChildCacheItem = Nothing

        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        Refresh()

        ' Set only after the first Refresh, so that call takes the first-run branches for filters
        ' and spawn parameters.
        IsInitialised = True

    End Sub

#End Region

#Region "Refresh"

    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            ' Filters are rebuilt on the first run, when the binder reports unsaved changes, or
            ' when the filter panel data no longer matches the fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then

                _dataBinder.RefreshMainFilters()

            End If

            If Not _dataBinder.Filters_IsValid() Then

                ' With invalid filters the content panel is hidden and the grid is not loaded.
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)

            Else ' FILTERS ARE VALID SO CONTINUE

                If Not IsInitialised Then ' HANDLING SPAWNPARAMS 

                    ' Only on the first refresh can a spawn call carrying a visible filter value
                    ' switch the content on.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then

                        IsFilterButtonClicked = True

                    End If

                End If

                ' IN USE
                IsContentShowing = IsFilterButtonClicked
                ' IN USE

            End If

            SetContentPanelVisibility(IsContentShowing)

            Select Case Fields.Tabs.SelectedTab

                Case "Grid"

                    ' Only the Grid tab has loading logic here, and it runs only when content is
                    ' showing.
                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    End If

                    ' Leaves before the filter panel, state, focus and drawing steps below; the
                    ' Finally block still runs.
                    If IsAbortAndClose Then Exit Sub

            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
            _businessLogic.RefreshState()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount _
            Then My.Forms.MainForm.RefreshMenuItems()

            ' Single-line If/Else: the filter panel collapses only when content is showing and
            ' auto-collapse is enabled; otherwise it is expanded.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel _
            Then App.MainForm.CollapseFilterPanel(IsContentShowing) _
            Else App.MainForm.ExpandFilterPanel(IsContentShowing)

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException

            SetAbortAndClose(ex,
                 ex.Message,
                 ex.ParameterText,
                 ex.UserErrorMessage,
                 NAME_OF_METHOD:="Refresh")

        Catch ex As Exception

            SetAbortAndClose(ex,
                NAME_OF_METHOD:="Refresh")

        Finally

            ' Reports a critical error only when the abort flag is set and IsNotValidation also
            ' holds.
            If IsAbortAndClose _
            AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region "GetScreenView"

    Public Overrides Function GetScreenView() As LayoutPanel

        Return _view.CreateScreen()

    End Function

#End Region

#Region "KeyDown"

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

#End Region

#Region "SelectNext"

    Public Overrides Sub SelectNext()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then

            Fields.Tabs.SelectNext()

        End If

    End Sub

#End Region

#Region "SelectPrevious"

    Public Overrides Sub SelectPrevious()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then

            Fields.Tabs.SelectPrevious()

        End If

    End Sub

#End Region

#Region "SelectInitialControl"

    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then

            InitialControl.Focus()
            InitialControl.Select()

        Else

            SelectFirstFilter()

        End If

    End Sub

    ''' <summary>
    ''' Walks the tab order from currentControl and skips controls whose TabStop is False, recursing
    ''' once per skipped control. With the defaults, the call that would make the 51st lookup
    ''' returns Nothing, so at most 50 lookups happen. It also returns Nothing when no next control
    ''' exists.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control

        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nxtCtl As Control = Screen.GetNextControl(currentControl, isForward)

        If nxtCtl IsNot Nothing AndAlso Not nxtCtl.TabStop Then
            Return GetNextControl(nxtCtl, isForward, currentIndex, limit)
        Else
            Return nxtCtl
        End If
    End Function


    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        ' Moves focus to the next or previous tab-stop control, searching nested containers and
        ' wrapping at the ends.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstFilter()

        ' Focuses the first tab-stop control after the collapse button in the expanded filter
        ' panel, wrapping around if needed.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).
                                 SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

#End Region

#Region "SetContentPanelVisibility"

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

        With Fields

            ' Looks up the content panel through the main form's dock rather than ScreenWindow. If
            ' the panel is missing, nothing changes.
            Dim pnl As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If pnl IsNot Nothing Then

                pnl.Visible = isVisible

                If isVisible Then

                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

                Else

                    ' While the content is hidden, the collapse button is denied, so the filter
                    ' panel cannot be collapsed over an empty screen.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied

                End If

            End If

        End With

    End Sub

#End Region

End Class

#Region "State"

''' <summary>
''' Immutable carrier for a single flag; HasNoGridData can be set only through the constructor.
''' </summary>
Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(HasNoGridData As Boolean)

        Me.HasNoGridData = HasNoGridData

    End Sub

End Structure

#End Region

End Namespace
