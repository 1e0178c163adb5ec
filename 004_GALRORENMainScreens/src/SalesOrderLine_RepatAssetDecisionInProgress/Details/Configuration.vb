' Builds and drives a details screen where repatriated assets on sales order lines are filtered,
' shown in a grid and given a decision. Initialise creates the screen's collaborators, each handed
' this Configuration, so they share its fields and flags. Controller then routes control events to
' BusinessLogic. ShowScreen clears every cached filter, combo box and grid item and then calls
' Refresh, which reloads data as needed, decides whether the content panel shows and refreshes the
' Main tab's grid and permissions. Errors in either path set the abort flag and end in the main
' form's critical-error handling; State carries a fixed set of flags about the screen's condition.
Imports System.Windows.Forms.Keys

Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RALNORO_VIEW = RalnoRo.WinForms.Constants.View

Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Interfaces
Imports GALROREN.Common.Utils

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Set to True by the constructor, so once the filters are valid, content shows on the first
    ''' refresh unless something clears this flag.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean
    Private _SpawnParameters As SpawnParameters

    Private _CustomMethodResult As ICustomMethodResult

    Public Sub New()
        IsFilterButtonClicked = True
    End Sub

    Public Property IsFilterButtonClicked As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set(value As Boolean)
            _IsFilterButtonClicked = value
        End Set
    End Property
    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult() As ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(value As ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    ''' <summary>
    ''' With no As clause this property's type is Object; it returns the content panel of this
    ''' screen's window.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RALNORO_VIEW.CONTENT_PANEL)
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
    ''' True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ''' <summary>
    ''' IsInitialised is cleared here and set again only at the end of ShowScreen, so the next
    ''' Refresh treats all cached data as stale.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        IsInitialised = False
        ClearAbortAndClose()

        ScreenName = "SalesOrderLine_RepatAssetDecisionInProgress.Details"
        ScreenTitle = "Repat Assets (Decision)"

        'SECURITY
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Repatriation", False) = PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for {"Asset Repatriation"} Security Group", "You do not have permission to access to this screen")
        Else

            Try

                ' Each component is created only if still Nothing, so calling Initialise again
                ' reuses them and Controller does not attach its handlers a second time.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must come after Fields and BusinessLogic, because its constructor
                ' subscribes BusinessLogic handlers to Fields controls; earlier it would find
                ' Nothing.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()
                Fields.Tabs.SelectDefaultTab()

                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs after either catch and also after success, so the critical-error call
                ' happens exactly when a catch has set the abort flag.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End If

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        ' Applies the configured permission type to each listed control, label and button of the
        ' Main tab and filter panel.
        With Fields

            .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .ClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
            .ClientInvoiceGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .RepatAssetDecisionIDComboBox.ControlPermissions.ApplyPermissionType()
            .RepatAssetDecisionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ViewSalesOrderLine_RepatAssetDecisionReviewButton.ControlPermissions.ApplyPermissionType()
            .Main_ApplyAllButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .RepatAssetActionTextIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Drawing stays suspended through the cache reset and is resumed at the end of Refresh.
        Me.Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while caches and the grid are cleared, so combo and grid handlers
        ' in BusinessLogic do not react to the reset.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing

        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = Nothing

        SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
        SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing
        Grid_DATA.ServiceContractID_CACHEITEM = Nothing

        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, which forces both RefreshControls and
        ' RefreshMainFilters below.
        Refresh()
        DataBinder.SetControlInitialValues()

        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' Screen controls reload on first show, when the binder is dirty, or when the cached
            ' screen data is no longer valid; the filter line below applies the same rule to the
            ' filter panel.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

            ' Invalid filters always hide the content and return to the default tab, whatever
            ' IsFilterButtonClicked holds.
            If Not _dataBinder.Filters_IsValid Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else

                ' On the first refresh a visible filter value passed in the spawn parameters
                ' counts as a filter click, so the screen opens with content shown.
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If

                ' Example: initialised, filters valid, IsFilterButtonClicked False gives
                ' IsContentShowing False and the content panel stays hidden.
                IsContentShowing = IsFilterButtonClicked

            End If

            SetContentPanelVisibility(IsContentShowing)

            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    If IsContentShowing Then
                        ' The Main grid is loaded only when content is visible; permissions are
                        ' refreshed either way.
                        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                    End If
                    ' If the grid load set the abort flag, the jump skips the remaining steps but
                    ' still resumes drawing; Finally then reports the error.
                    If IsAbortAndClose Then GoTo ExitPoint
                    _businessLogic.Main_RefreshControlPermissions(UserInteractionType.None)
            End Select

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            ScreenWindow.ScreenPanel.FindPanelById(RALNORO_VIEW.FILTER_PANEL).ResetScrollbars()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content shows and the auto-collapse setting is
            ' on; every other case expands it.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

ExitPoint:
            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' On abort, the dirty flag is cleared and permissions are reapplied before the main
            ' form handles the critical error.
            If IsAbortAndClose AndAlso IsNotValidation Then
                _dataBinder.IsDirty = False
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Depends on Initialise having created the view; the returned panel comes from
    ''' View.CreateScreen.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel

        Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' Key handling is left entirely to BusinessLogic.
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()

        ' Guards against calls made before Initialise has created Fields.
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

            SelectFirstFilter()

        End If

    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order from currentControl, skipping controls whose TabStop is
    ''' False, and returns the first tab stop found. Returns Nothing at the end of the order or once
    ''' limit is exceeded. Example: with limit 50 and currentIndex 0, the first call raises the
    ''' index to 1; if 50 non-tab-stop controls follow in a row, the call that raises it to 51
    ''' returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If ctl IsNot Nothing AndAlso Not ctl.TabStop = True Then
            Return GetNextControl(ctl, isForward, currentIndex, limit)
        Else
            Return ctl
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        ' Only tab stops are considered, nested children are included, and selection wraps to the
        ' first control after the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting the search at the panel itself selects its first tab stop.
        Screen.SelectNextControl(Screen, True, True, True, True)

        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            ' Text in a NonMaskedTextBox has its selection reset after it gains focus.
            CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub

    Friend Sub SelectFirstFilter()

        ' Starts after the collapse button inside the expanded filter panel, so the first
        ' selectable filter control gets focus.
        ScreenWindow.ScreenPanel.FindPanelById(RALNORO_VIEW.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

        With Fields

            ' The content panel is found through the main form's dock; if it is absent, neither
            ' visibility nor the collapse button changes.
            Dim contentPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RALNORO_VIEW.CONTENT_PANEL)

            If contentPanel IsNot Nothing Then

                contentPanel.Visible = isVisible

                If isVisible Then
                    ' The collapse button is ReadOnly while content is visible and AccessDenied
                    ' while it is hidden.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If

            End If

        End With

    End Sub

End Class

''' <summary>
''' Immutable set of screen-condition flags; values are fixed by the constructor, and a default
''' instance has every flag False.
''' </summary>
Public Structure State

    Private _Add As Boolean
    Public ReadOnly Property Add As Boolean
        Get
            Return _Add
        End Get
    End Property

    Private _Edit As Boolean
    Public ReadOnly Property Edit As Boolean
        Get
            Return _Edit
        End Get
    End Property

    Private _HasNoConsignmentClientIDFilter As Boolean
    Public ReadOnly Property HasNoConsignmentClientIDFilter As Boolean
        Get
            Return _HasNoConsignmentClientIDFilter
        End Get
    End Property

    Private _HasNoOwnerClientID As Boolean
    Public ReadOnly Property HasNoOwnerClientID As Boolean
        Get
            Return _HasNoOwnerClientID
        End Get
    End Property

    Private _HasNoRepatAssetDecisionID As Boolean
    Public ReadOnly Property HasNoRepatAssetDecisionID As Boolean
        Get
            Return _HasNoRepatAssetDecisionID
        End Get
    End Property

    Private _IsGridDirty As Boolean
    Public ReadOnly Property IsGridDirty As Boolean
        Get
            Return _IsGridDirty
        End Get
    End Property

    Private _IsNotInvoiceGroup As Boolean
    Public ReadOnly Property IsNotInvoiceGroup As Boolean
        Get
            Return _IsNotInvoiceGroup
        End Get
    End Property

    Private _RepatAssetHandlingDecisionID_IsNotTransfer As Boolean
    Public ReadOnly Property RepatAssetHandlingDecisionID_IsNotTransfer As Boolean
        Get
            Return _RepatAssetHandlingDecisionID_IsNotTransfer
        End Get
    End Property

    ''' <summary>
    ''' Parameters map one-to-one, in order, onto the read-only properties.
    ''' </summary>
    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   HasNoConsignmentClientIDFilter As Boolean,
                   HasNoOwnerClientID As Boolean,
                   HasNoRepatAssetDecisionID As Boolean,
                   IsGridDirty As Boolean,
                   IsNotInvoiceGroup As Boolean,
                   RepatAssetHandlingDecisionID_IsNotTransfer As Boolean)

        _Add = Add
        _Edit = Edit
        _HasNoConsignmentClientIDFilter = HasNoConsignmentClientIDFilter
        _HasNoOwnerClientID = HasNoOwnerClientID
        _HasNoRepatAssetDecisionID = HasNoRepatAssetDecisionID
        _IsGridDirty = IsGridDirty
        _IsNotInvoiceGroup = IsNotInvoiceGroup
        _RepatAssetHandlingDecisionID_IsNotTransfer = RepatAssetHandlingDecisionID_IsNotTransfer

    End Sub

End Structure

Public Class Controller

    ''' <summary>
    ''' Expects config.Fields and config.BusinessLogic to exist already, since every handler below
    ''' is bound through them.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ViewSalesOrderLine_RepatAssetDecisionReviewButton.Click, AddressOf .BusinessLogic.VIEWSALESORDERLINE_REPATASSETDECISIONREVIEWBUTTON_Click
            AddHandler .Fields.Main_ApplyAllButton.Click, AddressOf .BusinessLogic.Main_ApplyAllButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in any filter combo box runs the same handler as the filter button.
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.RepatAssetActionTextIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepatAssetActionTextIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.RepatAssetActionTextIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Changes to the three Main tab combo boxes each go to their own BusinessLogic
            ' handler.
            AddHandler .Fields.ClientInvoiceGroupTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.ClientInvoiceGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDComboBox_SelectedValueChanged
            AddHandler .Fields.RepatAssetDecisionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepatAssetDecisionIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class

End Namespace
