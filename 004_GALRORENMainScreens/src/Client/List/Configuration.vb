Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Controls
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces

Namespace Client.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Variables "
        Private _view As View

        Private _dataBinder As DataBinder

        Private _businessLogic As BusinessLogic

        Private _controller As Controller
#End Region

#Region " Properties "
        ''' <summary>
        ''' This defaults to True, so valid filters show the grid without a filter click.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' This is declared without a type, so it is Object and calls made through it are late
        ''' bound.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property

        'NOTE - because Initialisation is lazy we must ask for these objects from the Configuration 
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
                Return CType(_fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' The match is by control name, so renaming that control changes this result.
                Return Screen.ActiveControl.Name = "CancelButton"

            End Get
        End Property
#End Region

#Region " Initialise and Setup "
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False 'initialise before abort triggered (via Shown event)
            ClearAbortAndClose()
            ScreenName = "Client.List"
            ScreenTitle = "Clients"

            ' On Access Denied nothing is created, so Fields and the other objects stay Nothing
            ' and later framework calls must allow for that.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Clients", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Clients"), "You do not have permission to access to this screen")
            Else
                Try
                    '-All objects are created in the configuration Initialise method
                    '-All other objects are initialised here or by lazy initialisation in their property accessors
                    If _fields Is Nothing Then _fields = New Fields(Me)
                    ' Creation order matters, because the Controller constructor reads Fields and
                    ' BusinessLogic to attach handlers. The Is Nothing guards mean a repeat
                    ' Initialise reuses these objects and never attaches handlers twice.
                    If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                    If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                    If _controller Is Nothing Then _controller = New Controller(Me)
                    If _view Is Nothing Then _view = New View(Me)

                    Fields.Tabs.SelectDefaultTab(True)
                    _view.Initialise()

                Catch ex As Common.Structures.ScreenDataException

                    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception
                    SetAbortAndClose(ex)

                Finally
                    ' This runs for both caught exception types and for a clean run, so any abort
                    ' flag set during setup raises the critical error once here.
                    If IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(Me)
                    End If
                End Try
            End If

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                ' Each filter and button gets its permission applied here, so a new filter control
                ' needs its own line.
                .AddClientButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()

                .ClientTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .IsOwnerFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsInstallerFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsManufacturerFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsOtherFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .HasActiveConfirmedServiceContractFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed only around the cache and grid reset, and Refresh below runs
            ' with events live.
            WFSV.IsSuppressEvents = True

            'Clear caches
            FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Nothing

            'Grid items cleared before refresh and thus will always be retrieved from the database on showing the screen
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so this first Refresh always reloads the main
            ' filters and lets spawn parameters force a search.
            Refresh()

            ' This is set only after Refresh, so later refreshes reuse the filters unless the
            ' binder is dirty or the cached filter data is invalid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                'Load the Main Filters
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' The main filters are reloaded on first render, when the binder has unsaved
                    ' changes, or when the cached filter panel data no longer matches the fields.
                    _dataBinder.RefreshMainFilters()
                End If

                'Determine IsContentShowing
                If Not _dataBinder.Filters_IsValid Then ' Some filters are empty. No need to cater for forcing search from spawn parameters.
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    'First time rendering and spawn parameters filters has searchCriterias.
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        ' This forces a search on the first render when the spawn call carries
                        ' visible filter values, so results show without a click.
                        IsFilterButtonClicked = True
                    End If

                    ' With valid filters, content follows the filter button flag, which starts
                    ' True, so the first valid refresh shows results.
                    IsContentShowing = IsFilterButtonClicked
                End If

                'Set the Visibility
                SetContentPanelVisibility(IsContentShowing)

                'Load other Tabs
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        'Refresh the Grids (Can change the state)
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        ' A grid load failure sets the abort flag, and Exit Try skips the
                        ' remaining steps while the Finally block still runs.
                        If IsAbortAndClose Then Exit Try 'Error Occured

                End Select

                'Reset filters scrollbar
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                'Set the state of the Fields
                _businessLogic.RefreshState()

                'Select the first enabled control (this is different from the Initial Control)
                SelectInitialControl()

                'Refresh the menu items
                If APSV.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

                'Collapse the filter after first time clicking Filter
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' The filters collapse only when results are showing and auto collapse is on.
                    ' Otherwise the panel is expanded.
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException

                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' The critical error is raised only when an abort is set and IsNotValidation is
                ' true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' This needs Initialise to have created the view, which does not happen after Access
            ' Denied.
            Return _view.CreateScreen()
        End Function
#End Region

#Region " Event Mappings "
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
#End Region

#Region " Framework Handling Methods"
        Public Overrides Sub SelectNext()
            ' Fields is Nothing after Access Denied or before Initialise, so tab moves are ignored
            ' then.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' used in the form shown event
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub
#End Region

#Region " Regular Methods "

        ''' <summary>
        ''' Gets the next TabStop control on screen. The Screen calls GetNextControl with nested = False
        ''' which checks the Screen and its children looking for the next TabStop control.
        ''' If the children of the Screen contain a CustomPanel (marked as CustomTabNested) then the CustomPanel 
        ''' GetNextControl method is called with nested = True which checks the CustomPanel and it's children 
        ''' looking for the next TabStop control. This allows inclusion of nested controls within the Screen tab 
        ''' index processing. 
        ''' A tabindex is assigned to each Control (and CustomPanel marked as CustomTabNested).
        ''' TabIndexes start at 10 and go up in 10's.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0,
                                       Optional limit As Integer = 50) As Control

            'limit iteration to avoid looping forever
            currentIndex += 1
            ' With the default limit of 50, at most 50 lookups are made. If 50 controls in a row
            ' have TabStop False, the result is Nothing rather than an endless loop.
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)

            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                ' Controls with TabStop False are skipped by recursing from them, and currentIndex
                ' carries the count so the limit holds across calls.
                ctl = GetNextControl(ctl, isForward, currentIndex, limit)
            End If

            Return ctl
        End Function

        ''' <summary>
        ''' This method causes the control with the focus to select the next control in the form.
        ''' </summary>
        ''' <param name="currentControl">The control that currently has the focus.</param>
        ''' <param name="isForward">True to move forward in the tab order; False to move backward.</param>
        ''' <remarks></remarks>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' In the Control.SelectNextControl signature, the True flags mean tab stops only,
            ' include nested children, and wrap at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub

        ''' <summary>
        ''' Passing control to the Expanded Filter Panel
        ''' </summary>
        ''' <remarks>
        ''' Since the Expanded filter panel is used only when content is visibile and filter panel is expanded
        ''' This is the most easiest way to access the filter panel.
        ''' </remarks>
        Friend Sub SelectFirstFilter()
            ' Startig focus point so second looping cycle within the Filter Panel will focus to ClientType combobox.
            ' If this starts from filter button, it will be 3rd (FilterButton -> ClientType -> FocusPoint)
            DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ' Used because we want to avoid re-initialising the panel EACH time we show it (We want to quickly show and hide the panel)
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' If the content panel is not docked, nothing changes, including the collapse
                ' button permission.
                Dim panel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If panel IsNot Nothing Then
                    panel.Visible = isVisible
                    If isVisible Then
                        ' The filter panel can be collapsed only while results are visible, so the
                        ' filters cannot be hidden over an empty screen.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessAllowed
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' HasNoGridData is set only through the constructor, and its value cannot change afterwards.
    ''' </summary>
    Public Structure State
        Private _HasNoGridData As Boolean
        Public ReadOnly Property HasNoGridData As Boolean
            Get
                Return _HasNoGridData
            End Get
        End Property

        Public Sub New(HasNoGridData As Boolean)
            _HasNoGridData = HasNoGridData
        End Sub
    End Structure

    Public Class Controller

        ''' <summary>
        ''' Handlers are attached once per Controller instance, and the Configuration creates only
        ''' one.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.AddClientButton.Click, AddressOf .BusinessLogic.ADDCLIENTBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                'FilterPanel
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in the combo box or the search text runs the same handler as the
                ' filter button.
                AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


                AddHandler .Fields.IsOwnerFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOwnerFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsInstallerFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInstallerFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsManufacturerFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsManufacturerFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsOtherFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOtherFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.HasActiveConfirmedServiceContractFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasActiveConfirmedServiceContractFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

            End With
        End Sub

    End Class

End Namespace
