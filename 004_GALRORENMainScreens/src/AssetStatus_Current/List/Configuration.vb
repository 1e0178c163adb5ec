' Runs a list screen whose filter panel holds combo boxes, date pickers and a check box, and whose
' content panel shows a grid tab and an export button. Initialise checks the user's permission,
' then builds the Fields, DataBinder, BusinessLogic, Controller and View objects, each receiving
' this object so they can reach one another through it. ShowScreen empties the cached filter and
' grid data while events are suppressed, then calls Refresh. Refresh reloads filters when needed,
' decides whether the content panel is shown, and fills the grid. Controller connects control
' events to BusinessLogic handlers. Any exception during setup or refresh sets the abort-and-close
' state and is reported to the main form as a critical error.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Panels.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.AssetStatus_Current.List.CONSTANTS
Imports System.Windows.Forms

Namespace AssetStatus_Current.List

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
#Region " Properties "
    ''' <summary>
    ''' Collaborators are created in Initialise only while still Nothing, so later Initialise calls
    ''' reuse the same instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' Read by Refresh: when the filters are valid, this flag alone decides whether the content
    ''' panel is shown.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean
    ''' <summary>
    ''' Starting at True means the first valid Refresh shows content without a filter button press,
    ''' unless something clears the flag first.
    ''' </summary>
    Public Sub New()
        IsFilterButtonClicked = True
    End Sub
    Public Property IsFilterButtonClicked As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set
            _IsFilterButtonClicked = Value
        End Set
    End Property
    ''' <summary>
    ''' Set from Initialise's argument. On the first Refresh, its HasVisibleFilterSpawnCallValue can
    ''' force the filter flag on.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set
            _SpawnParameters = Value
        End Set
    End Property
    ''' <summary>
    ''' Looks up the content panel by id on every access. GetNextControl, SelectNextControl and
    ''' IsCancelButtonActive work through it.
    ''' </summary>
    Friend ReadOnly Property Screen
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
    ''' <summary>
    ''' Casts the base class's _fields to this screen's Fields type. It is Nothing until Initialise
    ''' creates it.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property
    ''' <summary>
    ''' True when the focused control in the content panel is named "CancelButton". The name is
    ''' compared as an exact string.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
#End Region ' Properties

#Region " Screen Methods "
    ''' <summary>
    ''' Clearing IsInitialised makes the next Refresh reload the main filters. ClearAbortAndClose
    ''' resets the abort state so the Finally block reacts only to failures from this call.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParams As Interfaces.ISpawnParameters)
        SpawnParameters = CType(spawnParams, SpawnParameters)
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "AssetStatus_Current.List"
        Me.ScreenTitle = "Work In Progress"
        ' A denied user gets AccessDenied, and the method returns before any collaborator is
        ' built, so the Fields and BusinessLogic properties stay Nothing.
        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Work In Progress") = PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Work In Progress"), "You do not have permission to access to this screen")
            Exit Sub
        End If
        Try
            ' Order matters: Controller's constructor reads controls from Fields and handler
            ' methods from BusinessLogic, so both must exist before Controller is created.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()
        Catch e As ScreenDataException
            SetAbortAndClose(e)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Each control applies its own permission type. The filter, clear, collapse and expand buttons
    ''' are not in this list. The collapse button's modal permission is set by
    ''' SetContentPanelVisibility instead.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .AssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ServiceTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ConsignmentArrivalFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .ConsignmentArrivalToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .ProcessingCompleteFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .ProcessingCompleteToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .IsNotPendingDeliveryFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    ''' <summary>
    ''' Events stay suppressed while the seven filter cache items and the grid cache item are set to
    ''' Nothing and the grid is cleared. This keeps handlers from reacting to the reset.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()
        Settings.WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing

        Me.Fields.Grid.Clear()

        ' Events are turned back on before Refresh, so changes made during the refresh reach their
        ' handlers.
        Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so this Refresh reloads the main filters and applies
        ' the spawn-parameter check. It is set True only afterwards.
        Me.Refresh()
        Me.IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' Filters are reloaded on the first refresh, when the data binder is dirty, or when
            ' FILTER_PANEL_DATA reports the current fields invalid. Any one condition is enough.
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(CType(_fields, Fields)) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters hide the content and return to the default tab, whatever the filter
            ' flag holds.
            If Not _dataBinder.Filters_IsValid() Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                ' On the first refresh, a spawn call that carries a visible filter value counts as
                ' a filter button press. For example, IsInitialised False and
                ' HasVisibleFilterSpawnCallValue True set the flag True, so IsContentShowing
                ' becomes True.
                If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If
            SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the Grid tab loads data, and only while content is showing. An abort during
            ' loading exits here, skipping the scrollbar reset, focus, menu refresh, panel
            ' collapse and ResumeDrawing.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    If Me.IsAbortAndClose Then Exit Sub
                Case Else
            End Select

            MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            Me.SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content is showing and the auto-collapse
            ' setting is on. Otherwise it expands, and is passed whether content is showing.
            If Me.IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()
        Catch e As ScreenDataException
            SetAbortAndClose(e)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' An abort is reported as a critical error unless IsNotValidation is set.
            If Me.IsAbortAndClose AndAlso Not Me.IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Depends on Initialise having created _view; it is Nothing before then.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function
    ''' <summary>
    ''' Key handling is forwarded unchanged to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
#End Region ' Screen Methods

#Region " FastTabs Methods "
    ''' <summary>
    ''' The Nothing checks let tab navigation be called before Initialise, or after an access-denied
    ''' exit, without failing.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub
    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub
#End Region 'FastTabs Methods

#Region " Select Initial Control "
    ''' <summary>
    ''' Falls back to the first filter control when no initial control has been set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If
    End Sub
    ''' <summary>
    ''' Recursively skips controls whose TabStop is False. currentIndex rises before the limit
    ''' check, so with the defaults at most 50 lookups run before Nothing is returned. For example,
    ''' if the next three controls are not tab stops, the fourth call returns the control after
    ''' them. Nothing is also returned when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
            Return GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        Else
            Return ctl
        End If
    End Function
    ''' <summary>
    ''' Moves focus among tab-stop controls only, including nested ones, and wraps from the last
    ''' control to the first.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    ''' <summary>
    ''' Starts just after the collapse button in the expanded filter panel and moves forward,
    ''' wrapping, to the first tab-stop control.
    ''' </summary>
    Friend Sub SelectFirstFilter()
        CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(ctl:=Me.Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    ''' <summary>
    ''' Does nothing if the main form's dock has no content panel. Otherwise, the collapse button is
    ''' made Editable while content is visible and AccessDenied while it is hidden.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Me.Fields
            Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If panel IsNot Nothing Then
                panel.Visible = isVisible
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub
#End Region ' Select Initial Control

End Class

''' <summary>
''' Wiring happens once, in the constructor, against the Fields and BusinessLogic already created by
''' Configuration.Initialise.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)
        With config
#Region " Content Panel "
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
#Region " Grid Tab "
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
#End Region ' Grid Tab

#Region " Filter Panel "
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.AssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetStatusIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in any filter combo box or date picker runs the same handler as the
            ' filter button.
            AddHandler .Fields.AssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ServiceTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ServiceTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ConsignmentArrivalFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ConsignmentArrivalFromDateFilterDatePicker_ValueChanged
            ' Each date picker also has a Leave handler, in addition to its ValueChanged handler.
            AddHandler .Fields.ConsignmentArrivalFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ConsignmentArrivalFromDateFilterDatePicker_Leave
            AddHandler .Fields.ConsignmentArrivalFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ConsignmentArrivalToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ConsignmentArrivalToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.ConsignmentArrivalToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ConsignmentArrivalToDateFilterDatePicker_Leave
            AddHandler .Fields.ConsignmentArrivalToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProcessingCompleteFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ProcessingCompleteFromDateFilterDatePicker_ValueChanged
            AddHandler .Fields.ProcessingCompleteFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ProcessingCompleteFromDateFilterDatePicker_Leave
            AddHandler .Fields.ProcessingCompleteFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProcessingCompleteToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ProcessingCompleteToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.ProcessingCompleteToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ProcessingCompleteToDateFilterDatePicker_Leave
            AddHandler .Fields.ProcessingCompleteToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The check box has only a toggle handler; no Enter-key handler is attached to it.
            AddHandler .Fields.IsNotPendingDeliveryFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotPendingDeliveryFilterCheckBox_ToggleStateChanged

#End Region ' Filter Panel

#End Region ' Content Panel


        End With
    End Sub

End Class
End Namespace
