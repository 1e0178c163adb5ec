' Drives a screen for assigning original service contracts to sales order lines. Initialise checks
' the user's permission and then builds the collaborators, each once: fields, custom methods, data
' binder, business logic, controller and view. ShowScreen clears the cached filter values and the
' grid, then calls Refresh. Refresh uses filter validity and the filter-button flag to decide
' whether the content panel shows, reloads the grid when the Grid tab is selected, and runs a
' post-refresh custom hook. Failures go through SetAbortAndClose and MainForm.ScreenCriticalError.
' Controller attaches control events to BusinessLogic handlers, State is a read-only pair of
' flags, and the remaining helpers move focus through the panels' tab order.
Namespace SalesOrderLine_OriginalServiceContract.Details

    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' Defaults to True, so valid filters show the content panel on the first refresh; Refresh
        ''' copies this flag into IsContentShowing whenever the filters are valid.
        ''' </summary>
        Private _IsFilterButtonClicked As Boolean = True
        Private _SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Holds the result of the latest CustomMethods.PostRefresh call, which Refresh checks for
        ''' a screen-data exception and for a user message.
        ''' </summary>
        Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
#End Region

#Region "Properties"

        ''' <summary>
        ''' Flag for screen panel
        ''' up: shown: default behavior, down: hidden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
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

        Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As GALROREN.Common.Structures.ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        ''' <summary>
        ''' Declared without a type, so it returns Object and members used on it (ActiveControl,
        ''' GetNextControl, SelectNextControl) are resolved at run time; the content panel is looked
        ''' up again on every access.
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
        ''' True only when the focused control in the content panel is named exactly "CancelButton".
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
#End Region

#Region "Methods"
        ''' <summary>
        ''' Main Initialise routine, called from GALRORENMainForm ShowScreen
        ''' organised into region blocks
        ''' </summary>
        ''' <param name="spawnParameters"></param>
        ''' <remarks></remarks>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Spawn parameters are stored first because Refresh reads them, and IsInitialised is
            ' reset so the first Refresh reloads the controls and filters unconditionally.
            Me.SpawnParameters = spawnParameters
            IsInitialised = False

            ' Clears abort state left from an earlier showing, so the Finally block below reacts
            ' only to failures raised during this call.
            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_OriginalServiceContract.Details"
            ScreenTitle = "Update Service Contracts"
            ' A Deny permission on the "Update Service Contracts" group stops here, before any
            ' collaborator is created; this exit is outside the Try, so ScreenCriticalError is not
            ' called on this path.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Update Service Contracts", False) = RalnoRo.WinForms.Security.PermissionType.Deny Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Update Service Contracts"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Creation order matters: the Controller constructor reads config.Fields and
                ' config.BusinessLogic to attach handlers, so both must exist before it. Reusing
                ' existing instances also keeps the handlers from being attached a second time on
                ' a repeated Initialise.
                If _fields Is Nothing Then _fields = New Fields(Me) ' Added Nothing checks to avoid creating new instance if exist and also move out creation from initialisation
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Custom methods are initialised before the default tab is selected and before the
                ' view is initialised.
                _customMethods.Initialise()

                'select initial tab and set the modal tab visibility
                Fields.Tabs.SelectDefaultTab()

                _view.Initialise()
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user message separately; any
                ' other exception uses the general overload.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs after either catch; when an abort was recorded, the main form is told that
                ' the screen failed.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fields needing security
        ''' * all non-standard controls will need security applied here
        ''' * this is only called for changes to current user security groups i.e. not called at Initialise
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            ' Each listed control re-applies its permission type from the current user's security
            ' groups; a control left out of this list keeps the permissions it already has.
            With Fields
                .OriginalServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
                .OriginalServiceContractIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .Grid_OriginalServiceContractAssignButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .OriginalAssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OriginalAssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OriginalManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OriginalManufactureYearFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Drawing is suspended and events are suppressed while caches and the grid are reset, so
        ''' no value-changed handler cascades. Refresh resumes drawing on its success path.
        ''' IsInitialised is set only after Refresh, so that Refresh runs in its first-time mode.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            ' Hides the content panels: will be visible only at first value changed
            Fields.Tabs.SuspendDrawing()

            'prevent cascade changes during initialisation
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            'initialise the cache
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            ' Setting each cache item to Nothing makes the next filter and grid loads fetch fresh
            ' values instead of reusing those from a previous showing.
            FILTER_PANEL_DATA.OriginalAssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OriginalManufacturerID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OriginalManufactureYear_CACHEITEM = Nothing
            SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            'clear grid
            Fields.Grid.Clear()

            ' Events are re-enabled before Refresh so that the controls it populates can raise
            ' their handlers.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            Refresh()

            ' The save button caption and initial control values are applied after Refresh has
            ' loaded the controls.
            Fields.GridSaveButton.Caption = "Assign"
            DataBinder.SetControlInitialValues()

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Enum and colour controls are reloaded only on the first refresh or when the data
                ' binder reports pending changes.
                If Not IsInitialised OrElse _dataBinder.IsDirty() Then
                    _dataBinder.RefreshControls() '(enum & color filter panel)
                End If

                ' Main filters are also reloaded when the cached filter data is no longer valid
                ' for the current Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and return to the default tab. With valid
                ' filters, the content follows IsFilterButtonClicked; on the first refresh, a
                ' spawn call with a visible filter value forces it to True. For example, valid
                ' filters, a False flag and such a spawn value give IsContentShowing True.
                If Not _dataBinder.Filters_IsValid Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the Grid tab has refresh work. The grid is reloaded only when the content
                ' is showing, and an abort during that reload leaves at once. The Finally block
                ' still runs, but ResumeDrawing below is skipped.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub
                        _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                End Select

                'reset the filter panel scroll (actually 1 pixel hack)
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' The post-refresh hook can fail the refresh: an exception flag is rethrown as a
                ' ScreenDataException, caught below, which leads to abort and close; otherwise any
                ' message is shown in an OK box.
                CustomMethodResult = CustomMethods.PostRefresh()

                If CustomMethodResult.IsScreenDataException Then
                    Throw New GALROREN.Common.Structures.ScreenDataException(CustomMethodResult)
                End If

                If CustomMethodResult.HasMessage Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
                End If

                ' State is refreshed after the grid load and the custom hook, so it reflects the
                ' data they left behind.
                _businessLogic.RefreshState()

                'select initial control in filter panel, if set else first in screen panel
                SelectInitialControl()

                If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when the content is visible and the
                ' auto-collapse setting is on; in every other case it expands, receiving the
                ' visibility flag.
                If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                ' Drawing resumes only on the success path; the exception paths leave drawing
                ' suspended.
                Fields.Tabs.ResumeDrawing()
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' On abort, outside validation, the dirty flag is cleared so the next refresh does
                ' not reload because of the failed state, grid permissions are refreshed, and a
                ' critical error is reported.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function
        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Select the first filter on the screen if there is one
        ''' else select first control
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

#End Region

#Region "GetNextControl"

        ''' <summary>
        ''' Walks the content panel's tab order, skipping controls whose TabStop is False by calling
        ''' itself recursively. currentIndex counts the steps and limit caps the recursion. For
        ''' example, A then B (TabStop False) then C returns C after two steps; with the default
        ''' limit of 50, the 51st step returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            ' When there is no next control, Nothing is returned directly instead of recursing.
            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return nextControl
            End If
        End Function

#End Region

#Region "SelectControl"

        ''' <summary>
        ''' Moves focus to the next or previous tab-stop control in the content panel, including
        ''' nested children, and wraps around at the ends.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            'select the first TabIndex control in screen panel: is used by Get Data only
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' After focusing the first content control, a non-masked text box has its text
            ' selection reset.
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

        ''' <summary>
        ''' Starting from the collapse button, the next tab-stop control in the expanded filter
        ''' panel gets focus, which is the first filter after that button.
        ''' </summary>
        Friend Sub SelectFirstFilter()
            'select the first TabIndex control in filter panel
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(
                Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' The content panel is looked up through MainForm.ScreenDock rather than the Screen
        ''' property; if it is not found, neither the visibility nor the collapse button's
        ''' permission changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                'set visibility
                Dim cp As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If cp IsNot Nothing Then
                    cp.Visible = isVisible

                    If isVisible Then
                        ' The collapse button gets an Update modal permission while the content is
                        ' visible and a Deny one while it is hidden.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Global.RalnoRo.WinForms.Security.PermissionType.Update
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Global.RalnoRo.WinForms.Security.PermissionType.Deny
                    End If
                End If
            End With
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Two flags that are set only through the constructor; a default State has both False.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasInvalidGrid() As Boolean
            Get
                Return _HasInvalidGrid
            End Get
        End Property
        Private _HasInvalidGrid As Boolean
        Public ReadOnly Property HasNoSalesOrderIDFilter() As Boolean
            Get
                Return _HasNoSalesOrderIDFilter
            End Get
        End Property
        Private _HasNoSalesOrderIDFilter As Boolean

        Public Sub New(HasInvalidGrid As Boolean, HasNoSalesOrderIDFilter As Boolean)
            _HasInvalidGrid = HasInvalidGrid
            _HasNoSalesOrderIDFilter = HasNoSalesOrderIDFilter
        End Sub
    End Structure

    ''' <summary>
    ''' Has no members beyond its constructor, whose only work is attaching handlers to controls; it
    ''' needs Fields and BusinessLogic already created on the configuration it receives.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                'buttons
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                ' The grid's cancel button is routed to the general CancelButton_Click handler.
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.EditSalesOrderButton.Click, AddressOf .BusinessLogic.EDITSALESORDERBUTTON_Click
                AddHandler .Fields.Grid_OriginalServiceContractAssignButton.Click, AddressOf .BusinessLogic.Grid_OriginalServiceContractAssignButton_Click
                'grid
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

                'filters
                'buttons for all filters
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The sales order filter reacts to text changes, while the combo box filters react
                ' to selected value changes.
                AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
                AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
                AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.OriginalAssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalAssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalAssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.OriginalAssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalAssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalAssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.OriginalManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalManufacturerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.OriginalManufactureYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalManufactureYearFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalManufactureYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The service contract combo box has only a value-changed handler; unlike the
                ' filters, pressing Enter in it is not wired to filtering.
                AddHandler .Fields.OriginalServiceContractIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalServiceContractIDComboBox_SelectedValueChanged

            End With

        End Sub
    End Class
End Namespace
