' Sets up and drives a list screen of dispatch dates. Configuration builds its Fields, DataBinder,
' BusinessLogic, Controller and View helpers, each constructed with this configuration, and
' Controller routes control events to BusinessLogic handlers. Initialise runs first: it checks the
' user's permission on the security group and creates any helpers not yet present. ShowScreen then
' clears the grid and cache items and calls Refresh. Refresh reloads filter defaults when needed,
' decides from the filters and the filter-button flag whether content is shown, loads the grid on
' the Grid tab, and restores focus and the filter panel state. Failures in Initialise and Refresh
' go through SetAbortAndClose and, once the abort flag is set, are reported to the main form as a
' critical screen error.
Imports GALROREN.Common
Imports GALROREN.Main.Screens.DispatchOrder_Dispatch.List
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Utilities
Imports GALROREN.Common.App
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.DispatchOrder_Dispatch.List.FILTER_PANEL_DATA
Imports GALROREN.Main.Screens.DispatchOrder_Dispatch.List.Grid_DATA

Namespace DispatchOrder_Dispatch.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Member Variables "

    ''' <summary>
    ''' Created in Initialise only when still Nothing, so calling Initialise again reuses the
    ''' existing helpers.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' Starts True, so once the filters are valid the content shows without the user pressing
    ''' Filter; Refresh copies this value into IsContentShowing.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True

#End Region

#Region " Properties "

    Public Property IsFilterButtonClicked As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set(ByVal value As Boolean)
            _IsFilterButtonClicked = value
        End Set
    End Property

    ''' <summary>
    ''' Set from the argument to Initialise; Refresh reads HasVisibleFilterSpawnCallValue from it
    ''' until the screen is marked initialised.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Generated Code "

    Friend ReadOnly Property Screen As Object
        Get
            ' Looks up the content panel every time it is read. It is typed as Object, so members
            ' such as ActiveControl and GetNextControl are resolved late-bound at run time.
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
            Return _fields
        End Get
    End Property

    Friend Overloads ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares the name of the focused control in the content panel, so renaming that
            ' control changes the result.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Stays False until ShowScreen finishes; while it is False, Refresh forces a filter reload
        ' and honours the spawn filter flag.
        IsInitialised = False

        ' Clears abort state left from an earlier run, so the Finally block below reacts only to
        ' failures from this call.
        ClearAbortAndClose()

        ScreenName = "DispatchOrder_Dispatch.List"
        ScreenTitle = "Dispatch Dates"

        ' A denied permission stops setup here: no helpers are built, and the Try and Finally
        ' below are skipped.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order List", False) = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Order List"), "You do not have permission to access to this screen", "Initialise")
        Else
            Try
                ' Order matters. Controller attaches BusinessLogic methods to Fields controls
                ' through this configuration, so Fields and BusinessLogic must both exist before
                ' Controller is created.
                If (_fields Is Nothing) Then _fields = New Fields(Me)
                If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
                If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
                If (_controller Is Nothing) Then _controller = New Controller(Me)
                If (_view Is Nothing) Then _view = New View(Me)

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException

                ' A ScreenDataException passes on its parameter text and user-facing message; any
                ' other exception is recorded with the exception alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                ' An abort set by either Catch block above is escalated here to the main form as a
                ' critical screen error.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only these six controls get their permission type applied here; the collapse button's modal
    ''' permission is set by SetContentPanelVisibility instead.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields

            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()
            .DispatchedDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DispatchedDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Sets the shared suppress flag while the cache items and grid are reset, so handlers that
        ' honour it stay quiet during the reset.
        WFSV.IsSuppressEvents = True

        ConsignmentClientID_CACHEITEM = Nothing
        CacheItem = Nothing

        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, so it reloads the filter defaults and
        ' may switch on the filter-button flag from the spawn parameters; only after it returns is
        ' the screen marked initialised.
        Refresh()
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            ' If Not Initialised or Data Is Dirty
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then

                ' Get Filter Panel defaults
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters hide the content whatever the flag says. Example: on first show with
            ' a visible-filter spawn value and valid filters, the flag is forced True and content
            ' shows; with invalid filters, content stays hidden and the default tab is selected.
            If Not _dataBinder.Filters_IsValid() Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                If IsInitialised = False AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If

                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            ' Only the Grid tab loads data, and only while content is showing; if that load sets
            ' the abort flag, the method returns at once and the Finally block still runs.
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing = True Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    If IsAbortAndClose Then Return
            End Select

            ' Resets the filter panel's scrollbars after its values may have been reloaded above.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            ' Refresh Ribbon & Buttons state
            _businessLogic.RefreshState()

            ' Set the focus to the Initial Control (this is set initially by the spawn or by the user by double-clicking an item in the grid. It can also be set by the business logic.
            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' Collapses the filter panel only when content is visible and the user setting asks
            ' for auto-collapse; otherwise the panel is expanded, with the same visibility flag
            ' passed in.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException

            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' Escalates only when the abort flag is set and IsNotValidation is True; otherwise the
            ' abort state stays set without a critical error report.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        ' Key handling is passed entirely to BusinessLogic.
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' The null checks let tab navigation be requested before Initialise has built Fields.
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            ' Falls back to the first filter control when no initial control has been set.
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order from currentControl and recurses in the same direction
    ''' past controls whose TabStop is False. Each call raises currentIndex, so with the default
    ''' limit of 50, the 51st call sees 51 and returns Nothing, which bounds the recursion depth.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        ' Guard against StackOverflowException.
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            ' Skipped controls are followed in the same direction as isForward.
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        End If

        ' Nothing here means either that no further control exists in that direction or that the
        ' step limit was reached; the caller cannot tell which.
        Return nextControl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Unlike GetNextControl, this moves focus, wraps at the ends, searches nested children and
        ' considers tab stops only.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Searches forward from the collapse button in the expanded filter panel, with wrapping,
        ' so the first tab-stop control after it receives focus.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Nothing happens if the main form's dock has no content panel. Otherwise, the collapse button
    ''' gets full access while the content is visible and access denied while it is hidden.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        Dim panel As LayoutPanel

        With Fields
            panel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If panel IsNot Nothing Then
                panel.Visible = isVisible
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
            End If
        End With

    End Sub

#End Region

End Class

''' <summary>
''' Holds all settings relating to the state of the current screen.
''' </summary>
''' <remarks></remarks>
Public Structure State
    ''' <summary>
    ''' The only value is set through the constructor; a default-initialised State has HasNoGridData
    ''' False.
    ''' </summary>
    Public Sub New(ByVal HasNoGridData As Boolean)
        Me.HasNoGridData = HasNoGridData
    End Sub
    Public ReadOnly Property HasNoGridData As Boolean
End Structure


''' <summary>
''' Wires up the events for the current screen.
''' </summary>
''' <remarks></remarks>
Public Class Controller
    ''' <summary>
    ''' Each control event is wired to one BusinessLogic handler. FilterButton_Click is shared by
    ''' the Filter button and by the Enter key in both date pickers and the client combo box, so
    ''' pressing Enter in a filter runs the same path as clicking Filter.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            ' ********************************************************************************
            ' !! WARNING - ANY CHANGES TO THIS FILE WILL OVERWRITTEN BY REFLECTION ON BUILD !!
            ' ********************************************************************************
            ' ADD NEW EVENTS IN THE BusinessLogic class

            ' ********************************************************************************
            ' !! WARNING - ANY CHANGES TO THIS FILE WILL OVERWRITTEN BY REFLECTION ON BUILD !!
            ' ********************************************************************************

            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Each date picker reacts separately to a value change and to losing focus.
            AddHandler .Fields.DispatchedDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DispatchedDateFromFilterDatePicker_ValueChanged
            AddHandler .Fields.DispatchedDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DispatchedDateFromFilterDatePicker_Leave
            AddHandler .Fields.DispatchedDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DispatchedDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DispatchedDateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DispatchedDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DispatchedDateToFilterDatePicker_Leave
            AddHandler .Fields.DispatchedDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_ToggleStateChanged

        End With
    End Sub
End Class

End Namespace
