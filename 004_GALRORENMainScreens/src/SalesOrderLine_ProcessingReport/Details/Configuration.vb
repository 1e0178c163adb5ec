' Drives a report screen that shows a processing summary grid, filtered by date range, client,
' service type, contract, asset type and asset model. Initialise checks the "Client Reports"
' permission and creates the helper objects once, each holding this configuration. It then
' initialises the custom methods, the default tab and the view. ShowScreen clears the cached
' filter values and the grid with events suppressed, then calls Refresh, which validates the
' filters, decides whether content shows, reloads the grid and updates state, focus and the filter
' panel. Controller connects control events to BusinessLogic handlers, and State carries two
' read-only flags.
Imports RalnoRo.WinForms.Layout.Panels

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.Enumerations
Imports GALROREN.Common.Enumerations
Imports GALROREN.Common.Classes
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.SalesOrderLine_ProcessingReport.Details
Imports GALROREN.Common

Namespace SalesOrderLine_ProcessingReport.Details

Partial Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Variablia "
    ' the dynamic part of the screen, **should be only one**
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Starts True, so the first Refresh with valid filters shows content without a Filter click;
    ''' Refresh copies this flag into IsContentShowing whenever the filters pass validation.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    ''' <summary>
    ''' Typed as Object, so the members later called on it (ActiveControl, GetNextControl,
    ''' SelectNextControl) are resolved late, at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
            ' Casts the shared _fields to this screen's Fields type; it holds the instance
            ' Initialise creates.
            Return CType(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Relies on the content panel having an active control and on the cancel button being
            ' named exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

#Region " Initialise "

    ''' <summary>
    ''' Runs in a fixed order: reset flags, check permission, build helpers, then initialise custom
    ''' methods, tab and view; any exception becomes an abort-and-close rather than escaping.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Left False until ShowScreen finishes, so the first Refresh always reloads the main
        ' filters and applies the spawn-parameter rule.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "SalesOrderLine_ProcessingReport.Details"
        Me.ScreenTitle = "Client Processing Report"

        ' A denied user returns here before the Try, so no helpers or view are built and the
        ' Finally block's critical-error report does not run.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Reports", False) = PermissionType.Denied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Reports"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' Each helper is created only when missing, so a repeat Initialise reuses the same
            ' instances; Controller must come after Fields and BusinessLogic because its
            ' constructor reads both through this configuration.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' Custom methods are initialised before the default tab is selected and before the
            ' view builds itself.
            _customMethods.Initialise()
            Me.Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()
        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ex)
        Finally
            ' Runs on success too, but only reports when one of the catches above set the abort
            ' flag.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region " ApplyInitialPermissions "

    ''' <summary>
    ''' Applies the configured permission type to each export button, the summary tab and the five
    ''' filter inputs; the filter, clear, collapse and expand buttons are not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ExportSalesOrderLine_ProcessingButton.ControlPermissions.ApplyPermissionType()
            .ExportSalesOrderLine_CheckedInBreakdownButton.ControlPermissions.ApplyPermissionType()
            .ExportSalesOrderLine_CheckInPhotoBreakdownButton.ControlPermissions.ApplyPermissionType()
            .ExportSalesOrderLine_StockCageReSortBreakdownButton.ControlPermissions.ApplyPermissionType()
            .ExportSalesOrderLine_ProcessingBreakdownButton.ControlPermissions.ApplyPermissionType()
            .ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton.ControlPermissions.ApplyPermissionType()
            .ExportSalesOrderLine_DestructionBreakdownButton.ControlPermissions.ApplyPermissionType()
            .SalesOrderLine_ProcessingSummaryTab.ControlPermissions.ApplyPermissionType()
            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ServiceTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

#End Region

#Region " ShowScreen "

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        ' Events are suppressed so clearing the cached filter items and the grid does not fire the
        ' change handlers Controller attached.
        WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
        SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing
        Me.Fields.SalesOrderLine_ProcessingSummaryGrid.Clear()
        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, so filters are reloaded first; only
        ' afterwards is the screen marked initialised.
        Me.Refresh()
        Me.IsInitialised = True

    End Sub

#End Region

#Region " Refresh "

    Public Overrides Sub Refresh()

        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' Main filters reload on the first refresh, after the binder reports changes, or when
            ' the filter panel data fails validation against the current fields; otherwise the
            ' existing filter values are kept.
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Me.Fields) = False Then _dataBinder.RefreshMainFilters()

            ' Invalid filters hide the content and reselect the default tab, whatever
            ' IsFilterButtonClicked holds.
            If _dataBinder.Filters_IsValid() = False Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                ' On the first refresh only, spawn parameters carrying a visible filter value
                ' force the content to show, even if the flag had been cleared earlier.
                If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True

                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            ' Visibility is applied before the grid reload, so the content panel and the collapse
            ' button's permission match IsContentShowing.
            Me.SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the summary tab has a refresh path; any other selected tab skips the grid
            ' reload.
            Select Case Me.Fields.Tabs.SelectedTab
                Case TAB_SALESORDERLINE_PROCESSINGSUMMARY
                    If Me.IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLine_ProcessingSummaryTab(Nothing, Nothing)
                    ' Stops if the grid reload set the abort flag; the Finally block still resumes
                    ' drawing and reports the error.
                    If Me.IsAbortAndClose Then Exit Sub
            End Select

            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            ' State and focus are refreshed after the grid so they see its current data.
            _businessLogic.RefreshState()
            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' Example: content showing with auto-collapse on collapses the filter panel; content
            ' showing with auto-collapse off, or content hidden, expands it, passing whether
            ' content is showing.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ex)
        Finally
            Me.Fields.Tabs.ResumeDrawing()
            ' The critical-error report is skipped when IsNotValidation is False, even if the
            ' abort flag is set.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region " GetScreenView "

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

#End Region

#Region " KeyDown "

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " SelectNext/Previous "

    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub

#End Region

#Region " SelectInitialControl "

    Public Overrides Sub SelectInitialControl()

        ' With no initial control set, focus goes to the first filter input instead.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstFilter()
        End If

    End Sub

#End Region

#Region " GetNextControl "

    ''' <summary>
    ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is False;
    ''' currentIndex counts the steps taken. Example: with the default limit of 50, the first call
    ''' makes the index 1, and if 50 controls in a row are not tab stops, the next call makes it 51
    ''' and returns Nothing. If the panel reports no next control, Nothing is returned at once.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1

        If currentIndex > limit Then Return Nothing
        Dim nextCtl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextCtl IsNot Nothing AndAlso nextCtl.TabStop = False Then
            Return GetNextControl(currentControl:=nextCtl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        End If
        Return nextCtl
    End Function

#End Region

#Region " SelectNextControl "

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

        ' Unlike GetNextControl, this moves focus and wraps from the last tab stop back to the
        ' first, searching nested containers.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

#End Region

#Region " SelectFirstFilter "

    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button inside the expanded filter panel and selects the next
        ' tab stop, so focus lands on the first filter input after it, wrapping if needed.
        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

#End Region

#Region " SetContentPanelVisibility "

    ''' <summary>
    ''' If the content layout panel cannot be found, neither its visibility nor the collapse
    ''' button's permission changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Me.Fields

            Dim contentlayoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If contentlayoutPanel IsNot Nothing Then
                contentlayoutPanel.Visible = isVisible
                ' The collapse button is enabled only while content is visible, so the filter
                ' panel cannot be collapsed over an empty screen.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If
            End If

        End With

    End Sub

#End Region

End Class

#Region " State "

''' <summary>
''' Immutable value holding two flags: whether the date range or client filter is missing, and
''' whether the summary grid has no data; both are set only through the constructor.
''' </summary>
Public Structure State

    Public ReadOnly Property HasNoDateFromOrDateToOrConsignmentClientID As Boolean
    Public ReadOnly Property HasNoSalesOrderLine_ProcessingSummaryGridData As Boolean

    ''' <summary>
    ''' The parameters share the property names, so the assignments target the auto-property backing
    ''' fields directly.
    ''' </summary>
    Public Sub New(ByVal HasNoDateFromOrDateToOrConsignmentClientID As Boolean, ByVal HasNoSalesOrderLine_ProcessingSummaryGridData As Boolean)
        _HasNoDateFromOrDateToOrConsignmentClientID = HasNoDateFromOrDateToOrConsignmentClientID
        _HasNoSalesOrderLine_ProcessingSummaryGridData = HasNoSalesOrderLine_ProcessingSummaryGridData
    End Sub

End Structure

#End Region

#Region " Controller "

''' <summary>
''' Wires events only in its constructor and keeps no reference to the configuration; handlers stay
''' attached as long as the controls and BusinessLogic live.
''' </summary>
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

            ' Event Handlers - Buttons
            AddHandler .Fields.ExportSalesOrderLine_ProcessingButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_ProcessingButton_Click
            AddHandler .Fields.ExportSalesOrderLine_CheckedInBreakdownButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_CheckedInBreakdownButton_Click
            AddHandler .Fields.ExportSalesOrderLine_CheckInPhotoBreakdownButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_CheckInPhotoBreakdownButton_Click
            AddHandler .Fields.ExportSalesOrderLine_StockCageReSortBreakdownButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_StockCageReSortBreakdownButton_Click
            AddHandler .Fields.ExportSalesOrderLine_ProcessingBreakdownButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_ProcessingBreakdownButton_Click
            AddHandler .Fields.ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton_Click
            AddHandler .Fields.ExportSalesOrderLine_DestructionBreakdownButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_DestructionBreakdownButton_Click
            ' Filter, clear, collapse and expand clicks all go to BusinessLogic, which holds the
            ' filter logic.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Event handlers - Filter controls
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            ' Leave on each date picker is handled apart from ValueChanged, so handling runs both
            ' when the value changes and when focus moves off.
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            ' Pressing Enter in any filter input runs the same handler as clicking the Filter
            ' button.
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The combo boxes react to SelectedValueChanged only; they have no Leave handlers.
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ServiceTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ServiceTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

End Class

#End Region

End Namespace
