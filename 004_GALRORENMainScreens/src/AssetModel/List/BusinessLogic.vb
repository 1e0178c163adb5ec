' Drives an asset model list screen: a filter panel, an editable grid of asset models, Excel
' export, keyboard shortcuts and save/cancel of grid edits, all reached through the configuration
' passed to the constructor. Each filter change discards the cached grid data in Grid_DATA, clears
' the filter-clicked flag, hides the content panel once the screen is initialised and calls
' RefreshState, which rebuilds State from that cache and disables export when it holds no data.
' Grid edits flow through Grid_GridChanged, which stamps each row's validity column and then calls
' Grid_RefreshControlPermissions; that method switches the whole main form in or out of modal mode
' only when the dirty state changes. Filter, Clear, Save and Cancel all end in a screen Refresh.
' Handlers wrapped in Try record failures with SetAbortAndClose, and their Finally blocks raise
' ScreenCriticalError whenever the configuration is flagged to abort.
Imports GALROREN.Common.Reports.AssetModel.Excel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.ManufacturerModel.List
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security

Namespace AssetModel.List
''' <summary>
''' Holds no grid data of its own; grid rows, cache and dirty flags live on the configuration's
''' fields, data binder and Grid_DATA.
''' </summary>
Public Class BusinessLogic
    ''' <summary>
    ''' Set once in the constructor; every handler reaches controls, the data binder, spawn
    ''' parameters and abort flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced by GetState on every RefreshState call through its backing field; other code only
    ''' reads it.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#Region "Constructors and Load Methods"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Control Event Handlers"
    ''' <summary>
    ''' Builds the report from the current filter control values, not from the last applied filter,
    ''' so it reflects what is typed even before Filter is pressed. When OpenAsExcel returns False,
    ''' the report's own ErrorMessage is shown and nothing is logged.
    ''' </summary>
    Public Sub ExportToExcelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Try
                Dim report As ReportHelper = New ReportHelper(New Report(CStr(.AssetModelNameFilterTextBox.Value), .AssetTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked.Value))
                If Not report.OpenAsExcel Then MessageBoxHelper.ShowOK(report.ErrorMessage, False)
            Catch CacheItemException As CacheItemException
                ' A CacheItemException is logged, but the user sees its UserErrorMessage rather
                ' than the raw exception text.
                MainForm.LogCustomMethodException(CacheItemException, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "ExportToExcelButton_Click")
                MessageBoxHelper.ShowOK(CacheItemException.UserErrorMessage, False)
                Exit Sub
            Catch ex As Exception
                ' Other errors are logged, and the user sees their message.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "ExportToExcelButton_Click")
                MessageBoxHelper.ShowOK(ex.Message)
                Exit Sub
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Maps keyboard shortcuts to screen actions; each branch ends with Exit Sub, so at most one
    ''' shortcut is handled per key press. F12 and F11 only move focus to Save or Cancel, while
    ''' Alt+S and Alt+C also run the click handler, but only on the Grid tab and only when that
    ''' button is currently Enabled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                    End If
                    Exit Sub
                End If

                If e.Alt = True And e.KeyCode = Keys.S Then
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                       .Fields.Tabs.SelectedTab = "Grid" Then
                        .Fields.GridSaveButton.Select()
                        ' Focus moves to the Save button before the save runs, so a pending grid
                        ' cell edit loses focus first.
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If
                    Exit Sub
                End If
                If e.Alt = True And e.KeyCode = Keys.C Then
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                       .Fields.Tabs.SelectedTab = "Grid" Then
                        .Fields.GridCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.KeyCode = Keys.F4 Then
                    ' A width of 0 for the expanded filter panel column means the panel is
                    ' collapsed, so F4 highlights the Expand button; any other width highlights
                    ' Collapse.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                End If

                If e.Alt = True And e.KeyCode = Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' Only runs when the Filter button is Enabled, which the filter change
                        ' handlers tie to Filters_IsValid.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.Alt = True And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With 'end main with 

        Catch ScreenDataException As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message on; the general
            ' catch below leaves those arguments empty.
            _cfg.SetAbortAndClose(ScreenDataException, ScreenDataException.Message, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "KeyDown")
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "KeyDown")
            Exit Sub
        Finally
            ' Finally also runs after the Exit Sub in either catch, so the critical error screen
            ' is raised whenever SetAbortAndClose flagged the configuration.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


#End Region

#Region "Refresh Grids"
    ''' <summary>
    ''' Initialises the grid the first time the Grid tab is shown. It then reloads through the data
    ''' binder when the screen is not yet initialised, the grid has unsaved edits, or the cached
    ''' grid data is no longer valid, and enables the grid through its dependency permission after
    ''' each reload.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
    End Sub
#End Region

#Region "Grid"
#Region "Events"
    ''' <summary>
    ''' Stamps the row's COLUMN_ISVALID from Grid_RowIsValid so Grid_IsValid can later scan the
    ''' whole table without re-checking each row. A Nothing row skips the stamp but still refreshes
    ''' Save/Cancel permissions.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As GridRow)
        If row IsNot Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Grid_RefreshControlPermissions(UserInteractionType.EnterDetail, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_CellEditorInitialised(sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
    End Sub

    ''' <summary>
    ''' The view button opens the manufacturer model list screen for the row's asset model and asset
    ''' type, and does nothing for a row without an AssetModelID. The delete branch works on the
    ''' grid's current row, not the row argument.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_VIEWMANUFACTURERMODELBUTTON"
                    If row.Value(Fields.Grid_Columns.AssetModelID) Is Nothing Then Exit Sub
                    App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ManufacturerModel.List.Configuration), New GALROREN.Main.Screens.ManufacturerModel.List.SpawnParameters With {.AssetModelID = row.Value(Fields.Grid_Columns.AssetModelID), .AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID)}, False)
                Case "GRID_DELETEBUTTON"
                    ' A row that was not added by the user yet has no AssetModelID cannot be
                    ' deleted or toggled, so it is refused with a message.
                    If Not .Grid.CurrentRow().IsAdded AndAlso .Grid.CurrentRow().Value(Fields.Grid_Columns.AssetModelID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub
                    End If
                    'If the row is a New Row remove it From the grid completely
                    If .Grid.CurrentRow().Value(Fields.Grid_Columns.AssetModelID) Is Nothing OrElse .Grid.CurrentRow().Value(Fields.Grid_Columns.AssetModelID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        'If the row is an Old Row - toggle delete status
                        .Grid.CurrentRow().Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If
                    .Grid.RepaintCurrentRow()
                    ' Marking the grid dirty before calling Grid_GridChanged makes the permission
                    ' refresh see the change and enable Save/Cancel.
                    .Grid.IsDirty = True
                    Grid_GridChanged(.Grid, .Grid.CurrentRow())
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Only a click on the error button column of a row whose error flag is True shows that row's
    ''' stored save error text; every other click is ignored.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
        With _cfg.Fields
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    ' Shown when the flagged row carries empty error text.
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
                Exit Sub
            End If
        End With
    End Sub

    ''' <summary>
    ''' Double-click acts as the View Manufacturer Model button when that column's button is
    ''' Enabled, or ReadOnly but neither a data action nor modal. Grid_RefreshControlPermissions
    ''' makes it ReadOnly while the grid is dirty, so this second case decides whether double-click
    ''' still works during editing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, ByVal row As GridRow)
        With _cfg.Fields
            If Fields.Grid_Columns.ViewManufacturerModelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
        (Fields.Grid_Columns.ViewManufacturerModelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
        Not Fields.Grid_Columns.ViewManufacturerModelButton.IsDataAction AndAlso
        Not Fields.Grid_Columns.ViewManufacturerModelButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_VIEWMANUFACTURERMODELBUTTON", row)
            End If
        End With
    End Sub
#End Region
#End Region

#Region "Filters"
#Region "Events"
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Dropping the cache makes the following Refresh load fresh data for the current
            ' filters.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Replaces the spawn parameters with an empty set, so values the screen was opened with no
    ''' longer apply, then resets every filter to its default: blank name, no selections and Active
    ''' checked.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters()
            .AssetModelNameFilterTextBox.Value = Nothing
            .AssetTypeIDFilterComboBox.SelectedValue = Nothing
            .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
            .HazardGroupIDFilterComboBox.SelectedValue = Nothing
            .IsActiveFilterCheckBox.IsChecked = True
            ' The flag is cleared here, unlike Filter, so the refresh runs as an unfiltered one.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' After collapsing, focus moves on from the first control inside the content panel so the
        ' keyboard does not stay in the hidden filter panel.
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Enables the Filter button only while Filters_IsValid holds, discards the cached grid data
    ''' and, once the screen is initialised, hides the content panel until Filter is pressed again.
    ''' The other filter change handlers below repeat this same sequence.
    ''' </summary>
    Public Sub AssetModelNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' With the cache cleared, GetState reports no grid data, so the RefreshState call
                ' below disables Excel export until the user filters again.
                Grid_DATA.CacheItem = Nothing
                ' Changes made before the screen is initialised leave the filter-clicked flag and
                ' the content panel as they are.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'so the filter button state is reset after a different filter changed event
                RefreshState()
            End With


        Catch ScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(ScreenDataException, ScreenDataException.Message, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "AssetModelNameFilterTextBox_TextChanged")
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "AssetModelNameFilterTextBox_TextChanged")
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the name filter handler, for the asset type selection.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'so the filter button state is reset after a different filter changed event
                RefreshState()
            End With


        Catch ScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(ScreenDataException, ScreenDataException.Message, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the name filter handler, for the smart meter group selection.
    ''' </summary>
    Public Sub SmartMeterGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'so the filter button state is reset after a different filter changed event
                RefreshState()
            End With


        Catch ScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(ScreenDataException, ScreenDataException.Message, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "SmartMeterGroupIDFilterComboBox_SelectedValueChanged")
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "SmartMeterGroupIDFilterComboBox_SelectedValueChanged")
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the name filter handler, for the hazard group selection.
    ''' </summary>
    Public Sub HazardGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'so the filter button state is reset after a different filter changed event
                RefreshState()
            End With


        Catch ScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(ScreenDataException, ScreenDataException.Message, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "HazardGroupIDFilterComboBox_SelectedValueChanged")
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "HazardGroupIDFilterComboBox_SelectedValueChanged")
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the name filter handler, for the active checkbox.
    ''' </summary>
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'so the filter button state is reset after a different filter changed event
                RefreshState()
            End With


        Catch ScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(ScreenDataException, ScreenDataException.Message, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region
#End Region

#Region "Save / Cancel"
    ''' <summary>
    ''' Holds the dirty state last applied to the application, so the screen-wide modal switch runs
    ''' only on a clean/dirty transition; it starts False, matching a clean screen.
    ''' </summary>
    Private _lastIsDirty As Boolean

    ''' <summary>
    ''' Treats the screen as dirty when either the data binder or the grid reports unsaved changes.
    ''' On a transition it makes the main form modal, turns menus, other windows, filters and the
    ''' view button read-only and disables Filter, Clear and Export, or restores them all when
    ''' clean. Save and Cancel are recalculated on every call.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            If _cfg.Fields.Grid.IsDirty Then isDirty = True
            Dim gridIsValid As Boolean = True
            If Not Grid_IsValid() Then gridIsValid = False

            ' Example: the first edit gives isDirty True against a stored False, so the block runs
            ' once; later edits match and skip it; after a save or cancel leaves the screen clean,
            ' False differs from True and everything is re-enabled.
            If isDirty <> _lastIsDirty Then
                _lastIsDirty = isDirty
                'MainForm is Modal when the details grid is dirty
                App.MainForm.IsModal = isDirty
                Dim StateType, ModalType As PermissionType
                If isDirty Then
                    StateType = PermissionType.ReadOnly
                    ModalType = PermissionType.Disabled
                Else
                    StateType = PermissionType.Enabled
                    ModalType = PermissionType.Enabled
                End If

                'Disable the menu and other none active windows
                App.MainForm.SetNonActiveWindows(StateType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = StateType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = StateType

                'Filters
                .AssetModelNameFilterTextBox.ControlPermissions.ModalPermissionType = StateType
                .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = StateType
                .SmartMeterGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = StateType
                .HazardGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = StateType
                .IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = StateType

                'Filter Buttons
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = ModalType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = ModalType
                .ExportToExcelButton.ControlPermissions.ModalPermissionType = ModalType

                'Row Level
                'Grid - View Manufacturer Model Button
                Fields.Grid_Columns.ViewManufacturerModelButton.ControlPermissions.ModalPermissionType = StateType
            End If

            ' Save needs both unsaved changes and a valid grid; Cancel below needs only unsaved
            ' changes.
            If isDirty AndAlso gridIsValid <> False Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If isDirty Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Pushes the modal permissions set above onto the grid and its controls.
            .Grid.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' A disabled grid, or one with no data, counts as valid. Otherwise any row whose stamped
    ''' COLUMN_ISVALID is False makes the grid invalid.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
        With _cfg.Fields
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True
            Dim isValidDataView As EnumerableRowCollection(Of DataRow) = .Grid.Data.AsEnumerable
            Dim hasRowsInValid As Boolean = isValidDataView.Any(Function(row) (Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Value)
            ' When no stamped row is invalid and the grid is dirty, the current row is re-checked
            ' directly, since its stamped value comes from the last GridChanged event.
            If Not hasRowsInValid AndAlso .Grid.IsDirty Then
                Return Grid_RowIsValid(.Grid.CurrentRow(True))
            Else
                Return Not hasRowsInValid
            End If
        End With
    End Function

    ''' <summary>
    ''' Works on ValidationValue, not Value. A Nothing row is invalid; a row flagged deleted is
    ''' always valid whatever its content; otherwise AssetTypeID, AssetModelName and HazardGroupID
    ''' must all be present. Example: a row with a name and type but no hazard group returns False,
    ''' and marking it deleted makes it True.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean
        With _cfg.Fields
            If row Is Nothing Then
                Return False
            ElseIf CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
                Return True
            ElseIf row.ValidationValue(Fields.Grid_Columns.AssetTypeID) Is Nothing Then
                Return False
            ElseIf row.ValidationValue(Fields.Grid_Columns.AssetModelName) Is Nothing Then
                Return False
            ElseIf row.ValidationValue(Fields.Grid_Columns.HazardGroupID) Is Nothing Then
                Return False
            Else
                Return True
            End If
        End With
    End Function
#End Region

#Region "UserInterface"
    ''' <summary>
    ''' HasNoGridData is True when nothing is cached or the cached data is empty, as it is right
    ''' after any filter change clears the cache.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
        End With
    End Function

#Region "State"
    ''' <summary>
    ''' Resets the Grid tab and Export button to no state permission, disables Export when there is
    ''' no grid data, then applies both. Only the Export button receives a state-based restriction
    ''' here.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _CurrentState = GetState()
                'set all to none
                .GridTab.ControlPermissions.ResetState()
                .ExportToExcelButton.ControlPermissions.ResetState()

                'set the state permission for those that need to be Disabled
                If _CurrentState.HasNoGridData Then
                    .ExportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                'Apply Permission Types
                .ExportToExcelButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()
            End With

        Catch ScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(ScreenDataException, ScreenDataException.Message, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "RefreshState")
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetModel\AssetModel.List\BusinessLogic.vb", "RefreshState")
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Only acts when the Save button is Enabled, so a call from the Alt+S shortcut follows the
    ''' same rule. A successful save refreshes the whole screen. A failed save reloads just the grid
    ''' and shows the error summary when rows hold errors.
    ''' </summary>
    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim detailsIsValid As Boolean = True, detailsSaved As Boolean = True
        With _cfg.Fields
            If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                If detailsIsValid Then
                    ' detailsIsValid and detailsSaved start True, so this always runs and its
                    ' result decides between a full refresh and a grid reload.
                    If detailsSaved Then detailsSaved = _cfg.DataBinder.Grid_Save()
                    If .Grid.HasError Then
                        ' Example: with 2 rows in error the message begins "2 record(s) could not
                        ' be saved."; the same text is shown in the message box below.
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                If detailsIsValid And detailsSaved Then
                    _cfg.Refresh()
                Else
                    If detailsIsValid Then
                        ' Reloads only the grid, so the rows in error keep their error flags for
                        ' the error button.
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Discards unsaved grid edits by refreshing the whole screen from its data source.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' When focus leaves a grid that fails validation, an invalid current row that is still a new
    ''' row is removed; invalid saved rows stay for the user to fix.
    ''' </summary>
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            If Not Grid_IsValid() Then
                If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then
                    .Grid.DeleteCurrentRow()
                End If
            End If
        End With
    End Sub

#End Region
End Class
End Namespace
