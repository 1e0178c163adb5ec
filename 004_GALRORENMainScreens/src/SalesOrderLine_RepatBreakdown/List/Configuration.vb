' Runs a filterable grid screen listing repat asset breakdown lines. Initialise first checks the
' security group, then builds the screen's helpers: Fields, DataBinder, BusinessLogic, Controller
' and View. ShowScreen clears the cached filter selections and the grid, calls Refresh and only
' then marks the screen initialised. Refresh reloads the filters when needed, decides whether the
' content panel shows, refreshes the grid tab, state and focus, and sets the filter panel's
' collapse state. Controller binds control events to BusinessLogic handlers, and State carries a
' single grid flag.
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Columns
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants.View


Namespace SalesOrderLine_RepatBreakdown.List


    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Refresh copies this flag into IsContentShowing whenever the filters are valid, so it
        ''' decides whether the grid loads.
        ''' </summary>
        Private _IsFilterButtonClicked As Boolean = True 'We need 'True' sometime when we open grid screen with multiple records with or without specific parameters. the 'true' loads the grid, and if there are parameters for loading single line, grid will load with a line only.
        Private _SpawnParameters As SpawnParameters

        Property IsFilterButtonClicked As Boolean
            Get
                Return _IsFilterButtonClicked
            End Get
            Set(value As Boolean)
                _IsFilterButtonClicked = value
            End Set
        End Property

        Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        ''' <summary>
        ''' Finds the content panel through this screen's own window; IsCancelButtonActive and
        ''' GetNextControl both search within it.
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

        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' Compares only the control name, so any active control named "CancelButton" in the
        ''' content panel counts.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        ''' <summary>
        ''' Sets the spawn parameters and clears the abort flag before anything else, so the Finally
        ''' check reflects only this run.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            Me.IsInitialised = False
            Me.ClearAbortAndClose()
            Me.ScreenName = "SalesOrderLine_RepatBreakdown.List"
            Me.ScreenTitle = "Repat Assets Breakdown"

            ' On Access Denied the method exits before any helper is created, and Fields,
            ' BusinessLogic and the rest stay Nothing.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Repatriation", False) = PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Repatriation"), "You do not have permission to access to this screen")
                Exit Sub
            End If
            Try
                ' Each helper is created only when still Nothing, so a repeated Initialise reuses
                ' the existing objects. Controller must come after Fields and BusinessLogic
                ' because its constructor reads both to attach handlers. Creating Controller only
                ' once also means no handler is attached twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' The default tab is selected before View.Initialise sets up the screen.
                Me.Fields.Tabs.SelectDefaultTab(True)
                ' Setup Screen
                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on to the
                ' abort; any other exception passes only itself.
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me.SetAbortAndClose(ex, )
            Finally
                ' Both catch branches set the abort flag, so the main form reports a critical
                ' error after either kind of failure.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies the permission type to the export button, the grid tab and the eleven filter
        ''' controls, one call each.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                Me.Fields.ExportReportButton.ControlPermissions.ApplyPermissionType()
                Me.Fields.GridTab.ControlPermissions.ApplyPermissionType()
                Me.Fields.CompositeOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.RepatAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                Me.Fields.SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                Me.Fields.DestructionApprovedFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                Me.Fields.DestructionApprovedToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()

            ' Drawing is suspended and events suppressed so that clearing the caches and the grid
            ' does not fire the value-changed handlers attached by Controller.
            Me.Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True

            ' Clears the cache items of the seven filter combo boxes. The serial text box, sales
            ' order selector and date pickers have no entries here.
            FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.RepatAssetStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so it reloads the main filters and
            ' honours any spawn filter values. Only afterwards is the screen marked initialised.
            Me.Refresh()

            Me.IsInitialised = True

        End Sub
        ''' <summary>
        ''' Drawing is resumed in Finally, which also runs after the Exit Sub on abort further down.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' Main filters are reloaded on the first run, when the binder is dirty, or when
                ' the filter panel data fails validation against the current fields.
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                If Not _dataBinder.Filters_IsValid() Then

                    ' With invalid filters the content is hidden and the default tab is
                    ' reselected, whatever IsFilterButtonClicked holds.
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)

                Else
                    ' On the first run, spawn parameters carrying a visible filter value force the
                    ' flag to True. For example, a screen opened with a filter value shows its
                    ' grid at once, even if the flag had been set to False.
                    If (Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue) Then
                        IsFilterButtonClicked = True
                    End If
                    Me.IsContentShowing = IsFilterButtonClicked

                End If

                ' Shows or hides the content panel and, with it, enables or denies the collapse
                ' button.
                SetContentPanelVisibility(Me.IsContentShowing)

                Select Case Me.Fields.Tabs.SelectedTab
                    ' Only the "Grid" tab is handled, and its grids are reloaded only while
                    ' content is showing. An abort raised during that reload stops the rest of the
                    ' refresh.
                    Case "Grid"
                        If Me.IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        If Me.IsAbortAndClose Then Exit Sub

                End Select

                ' Reset the Scroll Position back to [0] after a Filter Button Click
                Me.ScreenWindow.ScreenPanel.FindPanelById(FILTER_PANEL).ResetScrollbars()

                ' State is refreshed after the grid reload, and focus is set last.
                _businessLogic.RefreshState()
                SelectInitialControl()

                ' The main form's menu items are refreshed only when the application flag asks for
                ' menu counts.
                If (APSV.IsRefreshMenuCount) Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

                ' AutoCollapse Filter Panel.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    ' Expands whenever content is hidden or auto-collapse is off, passing the
                    ' visibility flag in both branches.
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If


            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me.SetAbortAndClose(ex, )

            Finally
                Me.Fields.Tabs.ResumeDrawing()
                ' A failure is reported as critical only when it is not a validation case.
                ' Validation aborts close quietly here.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub
        ''' <summary>
        ''' Relies on _view, which Initialise creates, so Initialise must run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' The guard covers calls made before Initialise, or after it exited on Access Denied, when
        ''' Fields is still Nothing.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub
        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub
        Public Overrides Sub SelectInitialControl()

            ' The initial control gets both Focus and Select. Without one, focus falls back to the
            ' first filter.
            If Not Me.InitialControl Is Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstFilter
            End If

        End Sub

        ''' <summary>
        ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is off.
        ''' The counter is raised before the limit check, so with the default limit of 50 the 51st
        ''' call returns Nothing. It also returns Nothing when no next control exists.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If nextControl Is Nothing OrElse nextControl.TabStop Then
                Return nextControl
            Else
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            End If
        End Function
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Moves only between tab stops, enters nested containers and wraps from the last
            ' control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            Dim panel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
            ' Starts just after the collapse button in the expanded filter panel and moves forward
            ' with wrap. This selects the first tab-stop control following that button.
            panel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                ' Looks the content panel up through the main form's screen dock rather than this
                ' screen's window. If it is not found, neither the visibility nor the button
                ' permission changes.
                Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If layoutPanel IsNot Nothing Then

                    layoutPanel.Visible = isVisible
                    If (isVisible) Then
                        ' The collapse button is usable only while content is showing; when
                        ' content is hidden it gets Access Denied, so the filter panel cannot be
                        ' collapsed over an empty screen.
                        Me.Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        Me.Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With

        End Sub

    End Class

    ''' <summary>
    ''' Holds one flag that can only be set through the constructor. A default-constructed State
    ''' reports False.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property HasNoGridData As Boolean
            Get
                Return _HasNoGridData
            End Get
        End Property
        Private _HasNoGridData As Boolean

        Public Sub New(HasNoGridData As Boolean)
            _HasNoGridData = HasNoGridData
        End Sub

    End Structure

    ''' <summary>
    ''' Keeps no state of its own; its constructor only attaches handlers to controls owned by the
    ''' configuration's Fields.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)

            With config
                ' Handlers bind to the BusinessLogic instance that exists at this moment, so that
                ' instance must already be created.
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeOwnerClientIDFilterComboBox_SelectedValueChanged
                ' Each filter's EnterKeyPressed is routed to FilterButton_Click, so pressing Enter
                ' in a filter acts like the Filter button.
                AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.RepatAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepatAssetStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.RepatAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
                ' The sales order selector reports text changes and its lookup button click
                ' through separate handlers.
                AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
                AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DestructionApprovedFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DestructionApprovedFromDateFilterDatePicker_ValueChanged
                ' The date pickers also handle Leave as well as ValueChanged, so leaving the field
                ' is processed apart from value changes.
                AddHandler .Fields.DestructionApprovedFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DestructionApprovedFromDateFilterDatePicker_Leave
                AddHandler .Fields.DestructionApprovedFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DestructionApprovedToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DestructionApprovedToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.DestructionApprovedToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DestructionApprovedToDateFilterDatePicker_Leave
                AddHandler .Fields.DestructionApprovedToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class

End Namespace
