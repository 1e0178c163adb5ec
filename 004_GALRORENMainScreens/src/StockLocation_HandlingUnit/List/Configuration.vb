' Defines the list screen for handling units: its configuration, an immutable state record and the
' event wiring. Initialise checks the user's permission, then builds the collaborators (fields,
' custom methods, data binder, business logic, controller, view). Each collaborator receives this
' configuration and reaches the others through it. ShowScreen clears cached filter data and the
' grid, then runs Refresh before marking the screen initialised, so the first Refresh takes the
' first-time path. Refresh decides whether the content panel shows from filter validity, spawn
' parameters and IsFilterButtonClicked, then refreshes the grid, state, focus and filter panel
' layout.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace StockLocation_HandlingUnit.List

    ''' <summary>
    ''' Holds the screen's collaborators and screen-level flags, and drives the initialise, show and
    ''' refresh cycle. The other classes reach one another only through this object.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' Refresh reads this flag to decide whether content is shown once filters are valid.
        ''' Refresh also sets it to True when the spawn parameters carry a visible filter value.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' Returned as Object, so members such as ActiveControl, GetNextControl and
        ''' SelectNextControl are resolved at run time, not checked at compile time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

        ''' <summary>
        ''' Compares only the control's name, so any active control named "CancelButton" counts.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ''' <summary>
        ''' Resets the initialised and abort flags before anything else, so a re-run starts from a
        ''' not-initialised, non-aborted state.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            Me.IsInitialised = False
            Me.ClearAbortAndClose()
            Me.ScreenName = "StockLocation_HandlingUnit.List"
            Me.ScreenTitle = "Handling Units"

            ' check security
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Handling Units", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' Returns before the Try block, so none of the collaborators are built and the
                ' critical error path in Finally is not reached.
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Handling Units"))
                Exit Sub
            End If

            Try
                ' create controls
                If _fields Is Nothing Then _fields = New Fields(Me)
                ' Each collaborator is created only when absent, so a repeated Initialise reuses
                ' the same instances. Because of this, the Controller constructor, and its
                ' AddHandler calls, runs only once.
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' The Controller must come after Fields and BusinessLogic, because its constructor
                ' attaches handlers to controls in Fields that point at BusinessLogic methods.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' initialise
                _customMethods.Initialise()
                ' Selects the default tab before the view builds the layout.
                Me.Fields.Tabs.SelectDefaultTab(True)

                ' create the screen layout
                _view.Initialise()
            Catch ex As ScreenDataException
                ' Hands the exception's message, parameter text and user message to
                ' SetAbortAndClose. Finally then shows the critical error because IsAbortAndClose
                ' is now set.
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' this is called whether is screen failed to load
                If Me.IsAbortAndClose Then
                    ' show critical error
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies each listed control's permission type. The filter panel collapse button's
        ''' permission is set separately, in SetContentPanelVisibility.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .AddStockLocation_HandlingUnitButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ParentStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsInternalFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while the cache items and grid are cleared, so control change
            ' handlers do not fire on these resets.
            WFSV.IsSuppressEvents = True
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False during this call. Refresh therefore resets the super
            ' filter values, reloads the main filters and, without a spawn call value, starts with
            ' the content panel hidden.
            Me.Refresh()
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()
                ' set control to default values
                If Not Me.IsInitialised Then
                    _businessLogic.ResetSuperFilterValues()
                End If

                ' refresh the filter definitions and the filter panel
                If (Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse (Not FILTER_PANEL_DATA.IsValid(Me.Fields))) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' ensure screen has valid filters and is not read only, before showing content panel
                If _dataBinder.Filters_IsValid Then

                    ' For example, if the screen opens without a spawn call value and is not yet
                    ' initialised, content stays hidden until the user applies a filter. If a
                    ' visible filter spawn value is present, IsFilterButtonClicked becomes True
                    ' and content shows straight away.
                    If (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then
                        ' auto hide content panel if screen is initialising
                        Me.IsContentShowing = False

                        ' select default tab
                        Me.Fields.Tabs.SelectDefaultTab(False)
                    Else
                        If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                            Me.IsFilterButtonClicked = True
                        End If
                        Me.IsContentShowing = Me.IsFilterButtonClicked
                    End If
                Else
                    ' Invalid filters always hide the content and return to the default tab,
                    ' whatever the spawn parameters say.
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                End If
                'Set content panel visibility
                SetContentPanelVisibility(Me.IsContentShowing)


                ' refresh grids, but only if content panel is being shown so that lookup data does get refreshed
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If Me.IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        ' Leaving here still runs Finally, which resumes drawing and shows the
                        ' critical error if the grid refresh aborted.
                        If Me.IsAbortAndClose Then Exit Sub

                End Select

                ' should screen scroll position be reset
                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                'refresh dynamic lookup items - regardless of state change, if any are dirty, refresh them so that cache is updated
                _businessLogic.RefreshState()


                ' set focus to initial control
                SelectInitialControl()


                ' update menu items token count
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If


                ' does user require auto collapse filter panel
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' Collapsing happens only when content is visible and the user setting asks
                    ' for it. In every other case the filter panel is expanded.
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Drawing is resumed on every exit path, including errors and the early Exit Sub.
                Me.Fields.Tabs.ResumeDrawing()
                ' this is called whether is screen failed to load
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    ' show critical error
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Checks both Fields and Tabs, since either may be Nothing before Initialise has built
        ''' them, for example after access was denied.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' if pre-destintation focus is set then 
            If Not Me.InitialControl Is Nothing Then
                ' focus on pre-destination control
                Me.InitialControl.Focus()
                ' Focus is called before Select, so the control becomes active, not only marked as
                ' selected.
                Me.InitialControl.Select()
            Else
                ' otherwise select first filter
                Me.SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks the screen's tab order recursively, skipping controls whose TabStop is False. Each
        ''' call adds one to currentIndex, so with the default limit of 50 a run of non-tab-stop
        ''' controls ends once currentIndex reaches 51, and the method returns Nothing. It also
        ''' returns Nothing when the screen has no further control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If Not nextControl Is Nothing AndAlso nextControl.TabStop = False Then
                    Return Me.GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
                Else
                    Return nextControl
                End If
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Moves focus only among tab-stop controls, includes nested children and wraps past
            ' the last control back to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            Dim filterpanel As Control = Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
            ' Starts from the collapse button and moves forward, so focus lands on the first
            ' tab-stop control after it in the expanded filter panel. The search wraps if none
            ' follows.
            filterpanel.SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Me.Fields
                'Set config state
                Dim screenpanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                ' If the content panel is not found in the dock, neither its visibility nor the
                ' collapse button permission changes.
                If Not screenpanel Is Nothing Then
                    'Set content panel visibility
                    screenpanel.Visible = isVisible
                    'Expand filter panel when hiding content panel
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                    Else
                        ' With content hidden, the collapse button is denied, so the filter panel
                        ' cannot be collapsed while it is the only thing on screen.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

    End Class

    ''' <summary>
    ''' An immutable set of three flags, assigned only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasInvalidGrid As Boolean
        Public ReadOnly Property HasNoGridData As Boolean
        Public ReadOnly Property HasNoLocationIDFilter As Boolean
        Public Sub New(ByVal HasInvalidGrid As Boolean, ByVal HasNoGridData As Boolean, ByVal HasNoLocationIDFilter As Boolean)
            Me.HasInvalidGrid = HasInvalidGrid
            Me.HasNoGridData = HasNoGridData
            Me.HasNoLocationIDFilter = HasNoLocationIDFilter
        End Sub
    End Structure

    ''' <summary>
    ''' Connects control events to BusinessLogic handlers once, when the Configuration builds it.
    ''' </summary>
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.AddStockLocation_HandlingUnitButton.Click, AddressOf .BusinessLogic.ADDSTOCKLOCATION_HANDLINGUNITBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
                ' Pressing Enter in the text filter, or in any of the three combo box filters
                ' below, runs the same handler as clicking the filter button.
                AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ParentStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ParentStockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ParentStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.IsInternalFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInternalFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Both check boxes report changes through ToggleStateChanged, while the combo
                ' boxes use SelectedValueChanged and the text box uses TextChanged.
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
            End With
        End Sub
    End Class

End Namespace
