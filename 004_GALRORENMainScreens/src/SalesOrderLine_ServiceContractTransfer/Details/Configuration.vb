' Builds and runs a screen for choosing assets to transfer onto a service contract. Initialise
' checks the security group, then creates Fields, DataBinder, BusinessLogic, Controller and View
' once each, passing itself to all of them so they share one set of state. ShowScreen clears the
' cached filter and grid data and calls Refresh. Refresh reloads controls and filters only when
' needed, then decides whether the content panel and grid are shown. Failures in Initialise and
' Refresh go through SetAbortAndClose and end in MainForm.ScreenCriticalError. State bundles five
' read-only flags that are fixed when it is constructed.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Main
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_ServiceContractTransfer.Details
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Refresh copies this into IsContentShowing when the filters are valid. A visible-filter spawn
    ''' value sets it to True there.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Looks up the content panel by id on every access. It is typed as Object, so ActiveControl,
    ''' GetNextControl and SelectNextControl are resolved late-bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing)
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
            ' _fields is held by the base class and cast here to this screen's Fields type.
            Return CType(_fields, Fields)
        End Get
    End Property

    ' Helper property that returns TRUE if the active control on the form is the CancelButton
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    ''' <summary>
    ''' Clears the initialised and abort flags before anything else, so a reused configuration
    ''' starts clean. A denied permission exits before any collaborator is built.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)
        SpawnParameters = spawnParams

        IsInitialised = False
        ClearAbortAndClose()

        ScreenName = "SalesOrderLine_ServiceContractTransfer.Details"
        ScreenTitle = "Select Assets for Service Contract Transfer"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Asset Transfers") = PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for {"Consignment Asset Transfers"} Security Group", "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' Each collaborator is created only if missing, so a second Initialise reuses the
            ' existing ones. The order matters: Controller's constructor wires events through
            ' Fields and BusinessLogic, so both must exist before it.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab()
            _view.Initialise()

        Catch ex As ScreenDataException
            ' ScreenDataException carries parameter text and a user-facing message, which are
            ' passed on. Any other exception is reported with the exception alone.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs on both success and failure, and only the abort flag decides whether the
            ' critical-error path is taken.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Covers the buttons, the main tab and each filter-panel control that Controller wires up.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        ' Specify any inital control/tab permissions here
        With Fields
            .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
            .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ApplyPermissionType()

            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()


            'Apply permisssions on Filter Panel

            .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FilterAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .CurrentServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .CurrentSalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            .IsNotPendingTransferFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub


    ''' <summary>
    ''' Drawing is suspended and events are suppressed while caches and the grid are cleared. This
    ''' stops the clearing from firing the handlers that Controller attached.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()

        WFSV.IsSuppressEvents = True

        ' Clear cache item's Filter panel control datasources
        SCREENDATA.CacheItem = Nothing
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing

        ' Clear grid
        Fields.Grid.Clear()

        ' Suppression covers only the clearing. Refresh and SetControlInitialValues run with
        ' events enabled.
        WFSV.IsSuppressEvents = False

        ' Reload Data
        Refresh()

        ' Set initial data on all fields
        DataBinder.SetControlInitialValues()

        ' Set screen as initialised
        IsInitialised = True
    End Sub

    ''' <summary>
    ''' After Initialise, IsInitialised is False, so the first Refresh reloads both controls and
    ''' filters. Later calls reload only when the binder is dirty or cached data is invalid.
    ''' </summary>
    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' Controls reload when the screen is not yet initialised, the binder is dirty, or
            ' SCREENDATA reports invalid.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

            ' Filter sources reload on the same conditions, using the filter panel's own validity
            ' check against Fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

            ' Content stays hidden when the filters are invalid, or on first load with no spawn
            ' call value. For example, a first open with HasSpawnCallValue False and IsInitialised
            ' False gives IsContentShowing False and selects the default tab.
            If Not _dataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                IsContentShowing = False

                ' Select main tab
                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' A visible-filter spawn value counts as a Filter click, so content shows at once
                ' without user input.
                If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If
                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)


            ' Only the "Main" tab has a case. Its grids load only while content is showing, but
            ' its control permissions are refreshed either way.
            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                    End If

                    'THIS IS ONLY IF ERROR OCCURRED WHILE CREATING GRIDS
                    If IsAbortAndClose Then Exit Sub

                    _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
            End Select

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

            ' Resets the filter panel's scroll position after its contents may have changed.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            _businessLogic.RefreshState()

            SelectInitialControl()

            ' The menu is refreshed only when the application setting asks for menu counts.
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content is visible and the user setting allows
            ' auto-collapse. Otherwise it is expanded.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If
            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Do these actions if error occurred, not if a user cancelled screen
            If IsAbortAndClose AndAlso IsNotValidation Then
                ' Clearing the dirty flag means the next Refresh reloads only if the screen is
                ' uninitialised or its cached data is invalid.
                DataBinder.IsDirty = False
                BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The layout comes from View, which Initialise must have created first.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overloads Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        ' Pass key down event to Business Logic
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Guards against Fields or its Tabs not existing yet, for example before Initialise has
        ' built them.
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' When no initial control is set, focus falls back to the first filter control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Walks the tab order recursively, skipping controls whose TabStop is False. currentIndex
    ''' rises by one per call and the walk returns Nothing once it passes limit. With the defaults,
    ''' the call that raises it to 51 stops after 50 lookups, so a long run of non-tab-stop controls
    ''' cannot recurse without bound. A Nothing from Screen.GetNextControl is returned as is.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            Return nextControl
        End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves focus among tab stops only, including nested children, wrapping past the last
        ' control.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button inside the expanded filter panel and moves forward
        ' through tab stops, nested and wrapping. This lands on the first filter control after
        ' that button.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' If the content panel is not found in the dock, nothing changes. Otherwise the collapse
    ''' button's modal permission follows the panel, denied while content is hidden and full entry
    ''' while it is shown.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim ContentPanel = App.MainForm.ScreenDock.GetLayoutPanel(CONTENT_PANEL)
            If ContentPanel IsNot Nothing Then
                ContentPanel.Visible = isVisible
                If isVisible Then
                    Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullDataEntry
                Else
                    Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
            End If
        End With

    End Sub


End Class

Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoGridData As Boolean
    Public ReadOnly Property HasNoLocationIDFilter As Boolean
    Public ReadOnly Property IsNotOpenTransfer As Boolean
    ''' <summary>
    ''' The parameters share the property names, so assignments go to the auto-property backing
    ''' fields (_Add and so on). Without this, the read-only properties could not be set.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoGridData As Boolean, ByVal HasNoLocationIDFilter As Boolean, ByVal IsNotOpenTransfer As Boolean)
        _Add = Add
        _Edit = Edit
        _HasNoGridData = HasNoGridData
        _HasNoLocationIDFilter = HasNoLocationIDFilter
        _IsNotOpenTransfer = IsNotOpenTransfer
    End Sub
End Structure
End Namespace
