' Drives the Manufacturer Models list screen and acts as the shared context handed to each of its
' helper objects. Initialise checks the Data Admin permission and then creates Fields, DataBinder,
' BusinessLogic, Controller and View, in that order, before the view initialises. ShowScreen
' clears the cached filter and grid data and the grid with events suppressed, then calls Refresh.
' Refresh chooses between showing only the filter panel and showing the grid content, reloads the
' grid when content is visible, and collapses or expands the filter panel. Failures in Initialise
' or Refresh set the abort state and are reported through MainForm.ScreenCriticalError.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Config
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Helpers
Imports System.Runtime.CompilerServices

Namespace ManufacturerModel.List
    ''' <summary>
    ''' Each helper receives this instance in its constructor and reaches the others through its
    ''' Friend properties.
    ''' </summary>
    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region "Properties"

        ''' <summary>
        ''' Refresh reads this once the filters are valid: content shows only while it is True.
        ''' Refresh sets it when the spawn parameters carry a visible filter value, and nothing in
        ''' this class resets it.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False
        Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Constructors"

        Sub New()
            MyBase.New
        End Sub

#End Region

#Region "configuration 'Properties' required by base"

        ''' <summary>
        ''' The content panel is looked up by id on every access. IsCancelButtonActive and the tab
        ''' navigation helpers all go through it.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

#End Region

#Region "Public Properties"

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
                ' Casts the shared _fields to this screen's Fields type; it is Nothing until
                ' Initialise creates it.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the content panel's focused control is named exactly
                ' "CancelButton".
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

#End Region

#Region "Initialization"

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            ' The cast runs before the Try, so passing a different spawn parameters type throws
            ' out of Initialise instead of reaching the handlers below.
            Me.SpawnParameters = DirectCast(spawnParameters, Screens.ManufacturerModel.List.SpawnParameters)

            ' Leaving this False until ShowScreen ends makes the first Refresh reload the main
            ' filters and show the filter panel when there is no spawn call value.
            IsInitialised = False

            ' Clears any abort left by an earlier run, so the Finally check reflects only this
            ' call.
            ClearAbortAndClose()

            ScreenName = "ManufacturerModel.List"
            ScreenTitle = "Manufacturer Models"

            'If the current user doesn't have permission to access this screen then exit sub.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Data Admin") = PermissionType.AccessDenied Then
                ' Returns before any helper is created, so Fields and the others stay Nothing on
                ' this path.
                AccessDenied($"User has Access Denied permission for Data Admin Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Existing helpers are reused on re-initialisation, so Controller adds its event
                ' handlers only once. Controller must be created after Fields and BusinessLogic
                ' because its constructor reads both.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                SetAbortAndClose(ex)
                Exit Sub

            Finally
                ' Both catch blocks reach this. The access-denied exit happens before the Try and
                ' does not.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies stored permission types only to the grid tab, the save button and the three
        ''' filter combo boxes.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            Dim Fields = Me.Fields

            Fields.GridTab.ControlPermissions.ApplyPermissionType()
            Fields.GridSaveButton.ControlPermissions.ApplyPermissionType()
            Fields.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Fields.AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Fields.ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End Sub

        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()

            ' Clearing the caches and the grid must not fire handlers. Events are re-enabled
            ' before Refresh so that changes made during the refresh fire normally.
            WFSV.IsSuppressEvents = True ' Stop all events firing

            ' Clear down cache item
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
            ' Clear down cache items
            Grid_DATA.CacheItem = Nothing
            Grid_DATA.AssetTypeID_CACHEITEM = Nothing
            Grid_DATA.AssetModelID_CACHEITEM = Nothing
            Grid_DATA.ManufacturerID_CACHEITEM = Nothing

            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False ' Allow events to fire

            ' Runs while IsInitialised is still False; the flag is set only after this first
            ' refresh completes.
            Me.Refresh()

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()
                ' Main filters are reloaded on the first refresh, when the binder is dirty, or
                ' when the filter panel's current values are invalid.
                If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Example: on a first showing with valid filters but no spawn call value, content
                ' stays hidden. On a later refresh with the same filters, content shows only if
                ' IsFilterButtonClicked is True.
                If (Not _dataBinder.Filters_IsValid() OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised)) Then
                    ' Filters have not been selected or added so always display the filter panel.
                    IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    If (Me.SpawnParameters.HasVisibleFilterSpawnCallValue) Then
                        Me.IsFilterButtonClicked = True
                    End If
                    ' Filters are already selected so show screen as per button click.
                    IsContentShowing = (IsFilterButtonClicked)
                End If

                ' Hiding the content also denies the filter panel's collapse button.
                SetContentPanelVisibility(IsContentShowing)

                ' Select the current tab.

                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If (IsContentShowing) Then
                            ' The grid reloads only when content is visible, but grid control
                            ' permissions are refreshed in either case.
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        ' RefreshGrids can set the abort state without throwing. Leaving here
                        ' skips the rest of the refresh, and Finally then reports the error.
                        If (IsAbortAndClose) Then
                            Exit Sub
                        End If

                        _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Refresh)

                End Select

                ' Show/Hide filter panel
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                SelectInitialControl()

                If (APSV.IsRefreshMenuCount) Then MainForm.RefreshMenuItems()

                ' Collapses only when content is showing and auto-collapse is switched on;
                ' otherwise it expands, passing whether content is visible.
                If (IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel = True) Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                ' Reached only when nothing threw and no abort ended the Grid case early.
                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                SetAbortAndClose(ex)
                Exit Sub

            Finally
                ' On an abort, the dirty flag is cleared and grid permissions are refreshed before
                ' the critical error is shown.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    Me.DataBinder.IsDirty = False

                    Me.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Refresh)

                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Requires Initialise to have created _view.
            Return _view.CreateScreen()
        End Function

#End Region

#Region "Form Overrides"

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' All key handling is delegated to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region "Tab Changed"

        Public Overrides Sub SelectNext()
            ' Both guards make these do nothing when Fields or its Tabs is Nothing, as after an
            ' access-denied Initialise.
            If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectNext()
        End Sub
        Public Overrides Sub SelectPrevious()
            If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            If (InitialControl IsNot Nothing) Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                ' With no InitialControl set, focus falls back to the first filter control.
                SelectFirstFilter
            End If
        End Sub

        ''' <summary>
        ''' Gets next control (in sequence) and skips those that are non-tabable
        ''' </summary>
        ''' <returns></returns>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' Each skipped non-tab-stop control adds one to currentIndex. With the default limit
            ' of 50, the 51st call returns Nothing, which bounds the recursion when no tab stop is
            ' found. A Nothing from the panel is returned as is.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(currentControl:=nextControl, isForward:=isForward,
                                      currentIndex:=currentIndex, limit:=limit)
            End If
            Return nextControl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this leaves the skipping to WinForms: only tab stops count,
            ' nested children are included, and the search wraps around.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starts just after the collapse button in the expanded filter panel and moves forward
            ' to the first tab stop, wrapping if needed.
            DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                ' The panel comes from the main form's dock rather than the Screen property; if it
                ' is not found, neither visibility nor permissions change.
                Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If (contentPanel IsNot Nothing) Then
                    contentPanel.Visible = isVisible

                    If (isVisible) Then
                        ' The collapse button is usable only while content is visible, so the
                        ' filter panel cannot be collapsed while it is the only thing shown.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Wires control events to BusinessLogic handlers and keeps no reference to either side.
    ''' Pressing Enter in any filter combo box runs the same handler as the filter button. No
    ''' handlers are removed here.
    ''' </summary>
    Public Class Controller

        Sub New(config As Configuration)
            With config
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
                AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub

    End Class

End Namespace
