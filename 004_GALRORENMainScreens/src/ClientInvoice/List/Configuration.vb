' Sets up and drives a client invoice list screen: Configuration builds its collaborators once,
' checks access, and decides on each refresh whether the filters are valid and whether the grid
' content should be shown. Controller connects filter, grid and button events to BusinessLogic
' handlers, so user actions flow from a control through that wiring into BusinessLogic.
' Configuration holds the shared state these parts read, such as IsInitialised,
' IsFilterButtonClicked and the spawn parameters. Initialise must run first. ShowScreen then
' clears the filter cache items and the grid, and calls Refresh before marking the screen
' initialised.
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.BaseClass.TableView
Imports RalnoRo

Namespace ClientInvoice.List

    Public Class Configuration : Inherits WinForms.Base.Configuration

        ''' <summary>
        ''' Collaborators are created lazily in Initialise and kept when it runs again, so each is
        ''' built once per Configuration instance.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        'Field Arrangement Helpers
        Public Property IsFilterButtonClicked As Boolean = True
        ''' <summary>
        ''' Set by Initialise. On the first pass, Refresh reads HasVisibleFilterSpawnCallValue from
        ''' it to decide whether to force the content to show.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' Declared without a type, so it is Object and members read from it are bound at run time.
        ''' It looks up the content panel on each access rather than caching it.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control of the content panel is named exactly
                ' CancelButton, so renaming that button makes this False.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ''' <summary>
        ''' Stores the spawn parameters, runs the access check, builds the collaborators in
        ''' dependency order and initialises the custom methods and the view. Any failure marks the
        ''' screen for abort and close.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Clearing IsInitialised makes the next Refresh take the first-pass path, which resets
            ' the super filters and reloads the main filters.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()

            Me.ScreenName = "ClientInvoice.List"
            Me.ScreenTitle = "Client Statements/Invoices"

            ' The access check reads the grid tab's security group, so the fields come first.
            If _fields Is Nothing Then _fields = New Fields(Me)

            'Access Denied
            If WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(Me.Fields.GridTab.RecordType, True) = WinForms.Security.PermissionType.AccessDenied Then
                ' Returns before the Try block, so for a denied user the collaborators are not
                ' created and no critical screen error is raised.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", Me.Fields.GridTab.RecordType),
                             "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                If _fields Is Nothing Then _fields = New Fields(Me) 'Modified to allow Reinitialise Single Instance Screen
                ' The null checks let a single-instance screen be reinitialised without rebuilding
                ' its parts. Controller is built only once, so its AddHandler calls never attach a
                ' second copy of a handler to the same event.
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller's constructor subscribes to controls in Fields with methods of
                ' BusinessLogic, so both must exist before this line.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

                ' The default tab is selected after the custom methods initialise and before the
                ' view initialises.
                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                ' Data errors pass their parameter text and user message on to SetAbortAndClose.
                ' Any other exception is recorded with the exception alone.
                Me.SetAbortAndClose(ex, ex.Message,
                                    DirectCast(ex, CacheItemException).ParameterText,
                                    DirectCast(ex, CacheItemException).UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch, so a failure anywhere in the block is reported as a
                ' critical screen error.
                If Me.IsAbortAndClose() Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Applies the stored permission type to each action button, the grid tab and each listed
        ''' filter control. A new control added to Fields needs its own line here to get its
        ''' permissions applied.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .AddClientInvoice_SalesOrderButton.ControlPermissions.ApplyPermissionType()
                .AddClientInvoice_ClientInvoiceGroupButton.ControlPermissions.ApplyPermissionType()
                .AddClientInvoice_ManualButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoice_RefreshButton.ControlPermissions.ApplyPermissionType()
                .ExportToExcelButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .InvoiceRefFilterTextBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .InvoiceTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterInvoiceStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .StatementDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .StatementDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .InvoiceDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .InvoiceDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        Public Overrides Sub ShowScreen()

            Me.Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while the filter cache items and the grid are cleared, so the
            ' SelectedValueChanged and ValueChanged handlers wired by Controller do not fire for
            ' these resets.
            WinForms.Settings.WFSV.IsSuppressEvents = True


            FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterInvoiceStatusID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            WinForms.Settings.WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so it takes the first-pass path.
            ' The flag is set only afterwards.
            Refresh()
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' Decides from filter validity and IsFilterButtonClicked whether the content panel shows,
        ''' then loads the grid if needed, places focus and collapses or expands the filter panel.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                If Not IsInitialised Then
                    Me.BusinessLogic.ResetSuperFilterValues()
                End If

                ' On later passes, the main filters reload only when the binder is dirty or the
                ' filter panel data fails validation against Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content whatever IsFilterButtonClicked holds.
                If Not _dataBinder.Filters_IsValid() Then
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' On the first pass only, a spawn call carrying a visible filter value forces
                    ' the content to show even if IsFilterButtonClicked was False.
                    If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    Me.IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(Me.IsContentShowing)

                Dim selectedTab As String = Me.Fields.Tabs.SelectedTab
                Select Case selectedTab
                    Case "Grid"
                        ' The grid loads only when the Grid tab is selected and content is
                        ' showing. Other tabs do nothing here.
                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        ' Exit Sub inside the Try still runs the Finally block below, which
                        ' reports the abort.
                        If Me.IsAbortAndClose Then Exit Sub
                    Case Else
                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                SelectInitialControl()

                If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' Example: with content showing and auto-collapse on, the filter panel collapses.
                ' With content hidden, or with auto-collapse off, it expands.
                If Me.IsContentShowing AndAlso WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message,
                                    DirectCast(ex, CacheItemException).ParameterText,
                                    DirectCast(ex, CacheItemException).UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, the critical error is raised here only when IsNotValidation
                ' also holds.
                If Me.IsAbortAndClose() AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' All key handling for the screen lives in BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub
        Public Overrides Sub SelectNext()
            ' Guarded because Fields and its tabs exist only after Initialise has built them.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub
        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub


        ''' <summary>
        ''' Focuses InitialControl when one is set. Otherwise it focuses the first filter after the
        ''' collapse button.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks past controls whose TabStop is False, counting steps in currentIndex. Example with
        ''' the default limit of 50: the first call raises the index to 1, and the 51st nested call
        ''' finds 51 above the limit and returns Nothing. So at most 50 lookups are made, and a run
        ''' of 50 non-tab-stop controls yields Nothing rather than endless recursion.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim ctlReturned As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctlReturned IsNot Nothing AndAlso Not ctlReturned.TabStop Then
                ' Each further step keeps the direction given by isForward.
                Return GetNextControl(ctlReturned, isForward, currentIndex, limit)
            Else
                ' Either a tab-stop control or Nothing when the content panel has no next control.
                Return ctlReturned
            End If
        End Function
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Picks only tab stops, searches nested containers and wraps past the last control
            ' back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starts just after the collapse button in the expanded filter panel and moves forward
            ' over tab stops, searching nested containers and wrapping. Focus therefore lands on
            ' the first tab stop that follows the button.
            CType(Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(
                                                                                                CType(Me.Fields.FilterPanelCollapseButton, Control),
                                                                                                True, True, True, True)
        End Sub

        ''' <summary>
        ''' When hidden, the collapse button is denied, so the filter panel cannot be collapsed
        ''' while no content shows. Inherit restores its normal permission. If the dock has no
        ''' content panel, nothing changes, including the button.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                Dim layoutPanel As WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
                If layoutPanel IsNot Nothing Then
                    layoutPanel.Visible = isVisible

                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Inherit
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

    End Class

    ''' <summary>
    ''' Subscribes BusinessLogic handlers to the screen's control events in its constructor. It
    ''' keeps no state and removes no handlers, so it relies on Initialise building it only once.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.AddClientInvoice_SalesOrderButton.Click, AddressOf .BusinessLogic.ADDCLIENTINVOICE_SALESORDERBUTTON_Click
                AddHandler .Fields.AddClientInvoice_ClientInvoiceGroupButton.Click, AddressOf .BusinessLogic.ADDCLIENTINVOICE_CLIENTINVOICEGROUPBUTTON_Click
                AddHandler .Fields.AddClientInvoice_ManualButton.Click, AddressOf .BusinessLogic.ADDCLIENTINVOICE_MANUALBUTTON_Click
                AddHandler .Fields.ClientInvoice_RefreshButton.Click, AddressOf .BusinessLogic.ClientInvoice_RefreshButton_Click
                AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.InvoiceRefFilterTextBox.TextChanged, AddressOf .BusinessLogic.InvoiceRefFilterTextBox_TextChanged
                ' EnterKeyPressed on each filter control goes to FilterButton_Click, so pressing
                ' Enter in any filter acts like clicking the Filter button.
                AddHandler .Fields.InvoiceRefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.InvoiceTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.InvoiceTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientInvoiceGroupTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
                AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
                AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterInvoiceStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterInvoiceStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterInvoiceStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StatementDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.StatementDateFromFilterDatePicker_ValueChanged
                ' Date pickers also forward Leave, so BusinessLogic is called when focus moves off
                ' a picker, not only when its value changes.
                AddHandler .Fields.StatementDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.StatementDateFromFilterDatePicker_Leave
                AddHandler .Fields.StatementDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StatementDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.StatementDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.StatementDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.StatementDateToFilterDatePicker_Leave
                AddHandler .Fields.StatementDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.InvoiceDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.InvoiceDateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.InvoiceDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.InvoiceDateFromFilterDatePicker_Leave
                AddHandler .Fields.InvoiceDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.InvoiceDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.InvoiceDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.InvoiceDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.InvoiceDateToFilterDatePicker_Leave
                AddHandler .Fields.InvoiceDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub

    End Class

End Namespace
