' Drives a list screen of handling-unit stock locations, reacting to filter edits, toolbar
' buttons, grid row buttons and shortcut keys, and keeping button permissions in step with the
' loaded data. Every filter change takes the same path: re-check filter validity to allow or deny
' the filter button, drop the cached grid rows held in Grid_DATA, hide the content panel once the
' screen is initialised, then call RefreshState. Typing a stock location name switches the other
' filters into a locked super-filter mode. The values they had before are kept in private fields
' and restored when the name is cleared. Exceptions in the screen's own handlers go to the
' configuration's abort-and-close path, while exceptions from custom hook methods are only logged.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.StockLocation_HandlingUnit.Excel
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor
Imports GALROREN.Main.Screens.StockLocation_HandlingUnit.Details
Imports GALROREN.Main.Screens.StockLocation_Move.Editor

Namespace StockLocation_HandlingUnit.List
Public Class BusinessLogic

#Region " Fields "
    ''' <summary>
    ''' Screen configuration shared by every handler, which reaches the filter controls, grid, data
    ''' binder, custom hooks and the refresh and abort helpers through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot computed by the last RefreshState call; Nothing until RefreshState has run once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
    Private _currentState As State
#End Region

#Region " Events "

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the editor dialog for a new handling unit, passing the current location, parent,
    ''' internal and consignment-client filter values as spawn parameters. A custom PreNav hook runs
    ''' first and can veto: a failed result stops here, showing its message only when it has one. An
    ''' exception from the hook is logged and also stops the action.
    ''' </summary>
    Public Sub ADDSTOCKLOCATION_HANDLINGUNITBUTTON_Click(sender As Object, e As System.EventArgs)
        Dim LFV = _cfg.Fields
        Dim result As ScreenResult

        Try
            _cfg.CustomMethodResult = _cfg.CustomMethods.ADDSTOCKLOCATION_HANDLINGUNITBUTTON_PreNav(sender, e)
            If Not _cfg.CustomMethodResult.Success Then
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
                Return
            End If
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_HandlingUnit\StockLocation_HandlingUnit.List\BusinessLogic.vb", "ADDSTOCKLOCATION_HANDLINGUNITBUTTON_Click")
            Return
        End Try

        result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.Configuration), New GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.SpawnParameters With
                 {
          .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
          .ParentStockLocationID = _cfg.Fields.ParentStockLocationIDFilterComboBox.SelectedValue,
          .IsInternal = _cfg.Fields.IsInternalFilterCheckBox.IsChecked,
          .ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue
        })

        ' The PostNav hook runs only when the dialog was not cancelled and receives the editor's
        ' fields; its message is shown whether or not it reports success.
        If Not result.Result = System.Windows.Forms.DialogResult.Cancel Then
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.ADDSTOCKLOCATION_HandlingUnitBUTTON_PostNav(sender, e, CType(result.Fields, GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.Fields))
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_HandlingUnit\StockLocation_HandlingUnit.List\BusinessLogic.vb", "ADDSTOCKLOCATION_HANDLINGUNITBUTTON_Click")
                Return
            End Try
        End If


        ' After a cancel, focus goes back to the first filter control.
        If result.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Builds the Excel report from six filter values: name, location, parent, internal,
    ''' consignment client and active. When OpenAsExcel returns False, the helper's own error
    ''' message is shown.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                Dim rh As New ReportHelper(New Report(.StockLocationNameFilterTextBox.Value, .LocationIDFilterComboBox.SelectedValue, .ParentStockLocationIDFilterComboBox.SelectedValue, .IsInternalFilterCheckBox.IsChecked, .ConsignmentClientIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked))
                If Not rh.OpenAsExcel Then MessageBoxHelper.ShowOK(rh.ErrorMessage)
            Catch ex As GALROREN.Common.Structures.CacheItemException
                ' CacheItemException carries a message meant for the user, while other exceptions
                ' show their own.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_HandlingUnit\StockLocation_HandlingUnit.List\BusinessLogic.vb", "ExportReportButton_Click")
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Return
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_HandlingUnit\StockLocation_HandlingUnit.List\BusinessLogic.vb", "ExportReportButton_Click")
                MessageBoxHelper.ShowOK(ex.Message)
                Return
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Handles screen shortcut keys; each recognised key returns at once, so later checks are
    ''' skipped.
    ''' </summary>
    Public Sub [KeyDown](e As KeyEventArgs)

        Try
            With _cfg

                ' F11 and Alt+C return here without any action.
                If e.KeyCode = Keys.F11 Then Return

                If e.Alt And e.KeyCode = Keys.C Then Return

                If e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded-filter column means the panel is collapsed, so F4
                    ' highlights the expand button; otherwise it highlights the collapse button.
                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.F Then
                    With .Fields
                        ' Alt+F acts only when the filter button's current permission is Allow, so
                        ' a denied button cannot be triggered from the keyboard. The button gets
                        ' focus, then its click handler is called with Nothing arguments.
                        If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            .FilterPanelFilterButton.Select()
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    End With
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.L Then
                    With .Fields
                        ' Same permission check as Alt+F, applied to the clear button for Alt+L.
                        If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            .FilterPanelClearButton.Select()
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End With
                    Return
                End If

            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message along; any other
            ' exception aborts with the exception alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs on every exit path, so the critical-error screen appears only when one of the
            ' catches has set the abort flag.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#Region " Grid Tab "
    ''' <summary>
    ''' Initialises the grid on first use, then reloads it only when the screen is not yet
    ''' initialised, the grid is dirty or the Grid_DATA cache is invalid; otherwise the cached rows
    ''' stay.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' After a reload, the grid's dependency permission is set to Allow.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
        End If

    End Sub

    Public Sub Grid_ButtonClick(sender As System.Object, buttonName As String, row As GridRow)

        Dim LFV = _cfg.Fields

        ' Dispatches a grid row button by its name.
        Select Case buttonName
            Case Fields.Grid_Columns.EditStockLocation_HandlingUnitButton.Name
                ' Rows without a StockLocationID are ignored rather than opening a details screen
                ' with no key.
                If row.Value(Fields.Grid_Columns.StockLocationID) Is Nothing Then Return
                ' Unlike the move case below, no list refresh follows opening the details screen.
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.Configuration), New GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.SpawnParameters With {.StockLocationID = row.Value(Fields.Grid_Columns.StockLocationID)})
            Case GRID_PRINTLABELBUTTON

                Try
                    ' Label printing is left entirely to the custom hook; its message shows when
                    ' present, and an exception is logged and swallowed.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_PrintLabelButton_Click(sender, row)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_HandlingUnit\StockLocation_HandlingUnit.List\BusinessLogic.vb", "Grid_ButtonClick")
                    Return
                End Try

            Case GRID_EDITSTOCKLOCATION_MOVEBUTTON
                If row.Value(Fields.Grid_Columns.StockLocationID) Is Nothing Then Return
                ' The move dialog's result is not checked, so the list is refreshed after
                ' OpenDialog returns whether the user saved or cancelled.
                App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StockLocation_Move.Editor.Configuration), New GALROREN.Main.Screens.StockLocation_Move.Editor.SpawnParameters With {.StockLocationID = row.Value(Fields.Grid_Columns.StockLocationID)})
                _cfg.Refresh()
        End Select

    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        Dim LFV = _cfg.Fields
        ' Double-click reuses the edit button path. AndAlso binds tighter than OrElse, so an Allow
        ' permission is enough on its own, while ReadOnly also requires the button to be neither a
        ' data action nor modal.
        If Fields.Grid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse Fields.Grid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
           Not Fields.Grid_Columns.EditStockLocation_HandlingUnitButton.IsDataAction AndAlso
           Not Fields.Grid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.IsModal Then Grid_ButtonClick(sender, Fields.Grid_Columns.EditStockLocation_HandlingUnitButton.Name, row)
    End Sub
#End Region

#Region " Filter Panel "
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        'Ensure we clear the cacheitem so that on refresh it goes back to the db
        Dim LFV = _cfg.Fields
        Grid_DATA.CacheItem = Nothing

        ' Marks the filter as applied; each filter change handler sets this back to False.
        _cfg.IsFilterButtonClicked = True

        _cfg.Refresh()
    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        'Ensure we clear the cacheitem so that on refresh it goes back to the db
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            ' New spawn parameters drop any values the screen was opened with, and
            ' ResetSuperFilterValues unlocks the filters before they are reset.
            _cfg.SpawnParameters = New SpawnParameters
            ResetSuperFilterValues()
            .StockLocationNameFilterTextBox.Value = Nothing
            .LocationIDFilterComboBox.SelectedValue = Nothing
            .ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
            .IsInternalFilterCheckBox.IsChecked = False
            .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            ' Defaults after clearing: all selections empty, IsInternal unchecked and IsActive
            ' checked.
            .IsActiveFilterCheckBox.IsChecked = True
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' After collapsing, focus moves to the next control starting from the content panel's
        ' first child.
        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        ' After expanding, focus moves to the first filter control.
        _cfg.SelectFirstFilter()
    End Sub

#Region " Filters "
    ''' <summary>
    ''' Besides the common filter-change steps, the name box drives the super-filter, in which a
    ''' non-empty name overrides the other filters.
    ''' </summary>
    Public Sub StockLocationNameFilterTextBox_TextChanged(sender As System.Object, e As EventArgs)

        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                End If


                ' Empty name: leave super-filter mode, restore the saved values and make the other
                ' filters editable again. LocationID is set before ParentStockLocationID, so if
                ' the location change handler runs and clears the parent, the saved parent value
                ' is written after it.
                If .StockLocationNameFilterTextBox.Value Is Nothing Then
                    _isStockLocationNameSuperFilterActive = False
                    .LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
                    .ParentStockLocationIDFilterComboBox.SelectedValue = _ParentStockLocationIDLockValue
                    .IsInternalFilterCheckBox.IsChecked = _IsInternalLockValue
                    .ConsignmentClientIDFilterComboBox.SelectedValue = _ConsignmentClientIDLockValue
                    .IsActiveFilterCheckBox.IsChecked = _IsActiveLockValue
                    .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                    .ParentStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                    .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                    .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                    .IsActiveFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                Else
                    ' The saved values are captured only on the first non-empty text. Example:
                    ' with LocationID 5 and IsActive checked, typing A saves 5 and True, then
                    ' clears and locks the filters; typing AB finds the flag set and keeps 5 and
                    ' True instead of the cleared values; deleting the text restores 5 and True.
                    If Not _isStockLocationNameSuperFilterActive Then
                        _isStockLocationNameSuperFilterActive = True
                        _LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue
                        _ParentStockLocationIDLockValue = .ParentStockLocationIDFilterComboBox.SelectedValue
                        _IsInternalLockValue = .IsInternalFilterCheckBox.IsChecked
                        _ConsignmentClientIDLockValue = .ConsignmentClientIDFilterComboBox.SelectedValue
                        _IsActiveLockValue = .IsActiveFilterCheckBox.IsChecked
                        .LocationIDFilterComboBox.SelectedValue = Nothing
                        .ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
                        .IsInternalFilterCheckBox.IsChecked = False
                        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                        ' IsActive is unchecked here, unlike ClearFilterButton_Click, which checks
                        ' it.
                        .IsActiveFilterCheckBox.IsChecked = False
                        .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .ParentStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .IsActiveFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                    End If
                End If

                ' Any filter change drops the cached grid rows, so old results cannot be reused by
                ' the next refresh.
                Grid_DATA.CacheItem = Nothing

                ' Only once the screen is initialised does a filter change clear the
                ' filter-applied flag and hide the content panel.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try
    End Sub
    ''' <summary>
    ''' Super-filter state: the flag says whether the name filter currently overrides the others,
    ''' and the lock values hold the other filters' values from the moment it took over.
    ''' </summary>
    Private _isStockLocationNameSuperFilterActive As Boolean
    Private _LocationIDLockValue As Integer?
    Private _ParentStockLocationIDLockValue As Integer?
    Private _IsInternalLockValue As Boolean
    Private _ConsignmentClientIDLockValue As Integer?
    Private _IsActiveLockValue As Boolean
    ''' <summary>
    ''' Parent stock locations depend on the location, so the parent selection is cleared first and
    ''' its list is rebuilt for the new location.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                End If

                .ParentStockLocationIDFilterComboBox.SelectedValue = Nothing

                If .LocationIDFilterComboBox.SelectedValue.HasValue Then
                    ' Loads stock locations for the chosen location; a failed load throws
                    ' ScreenDataException, which the catch below turns into abort-and-close.
                    FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                    If Not FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM)
                    ' Events are suppressed through the WFSV setting while the parent combo is
                    ' filled, then turned back on.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ParentStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    .ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
                Else
                    ' With no location selected, the parent combo is emptied and made read-only.
                    .ParentStockLocationIDFilterComboBox.Clear()
                    .ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' FilterAutoPopulateHelper receives the new location, or Nothing when none is
                ' selected.
                FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Only the common filter-change steps run for the parent filter.
    ''' </summary>
    Public Sub ParentStockLocationIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub IsInternalFilterCheckBox_ToggleStateChanged(sender As System.Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                End If

                ' IsInternal and consignment client exclude each other, so checking IsInternal
                ' clears the client.
                If .IsInternalFilterCheckBox.IsChecked Then .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
            ' Exit Sub still runs the Finally block.
            Exit Sub
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                End If

                ' Choosing a client unchecks IsInternal; clearing the client leaves IsInternal
                ' unchanged.
                If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then .IsInternalFilterCheckBox.IsChecked = False

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As System.Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()
            End With
            Exit Sub
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Leaves super-filter mode without restoring any values and unlocks all five filters;
    ''' assigning Nothing to the Boolean lock fields stores False.
    ''' </summary>
    Friend Sub ResetSuperFilterValues()
        With _cfg.Fields
            _isStockLocationNameSuperFilterActive = False
            _LocationIDLockValue = Nothing
            _ParentStockLocationIDLockValue = Nothing
            _IsInternalLockValue = Nothing
            _ConsignmentClientIDLockValue = Nothing
            _IsActiveLockValue = Nothing
            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
            .ParentStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
            .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
            .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
            .IsActiveFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
        End With
    End Sub

#End Region

#End Region

#End Region

#Region " Methods "

    ''' <summary>
    ''' Builds the state from three checks, in this order: no cached grid data; no cache or cached
    ''' data empty; no location selected.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing,
                             Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
                             Not .LocationIDFilterComboBox.SelectedValue.HasValue)
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state and rebuilds button permissions from scratch: each control's state is
    ''' reset, deny rules are layered on top, then ApplyPermissionType commits them.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                'Get the current state
                _currentState = GetState()
                .GridTab.ControlPermissions.ResetState()
                With .AddStockLocation_HandlingUnitButton
                    .ControlPermissions.ResetState()
                End With
                With .ExportReportButton
                    .ControlPermissions.ResetState()
                End With
                'Apply UI based on CurrentState


                'Disable Button State
                If _currentState.HasInvalidGrid Then
                    ' Adding needs both a valid grid and a location filter, since the editor is
                    ' seeded with the location; either condition alone denies it.
                    .AddStockLocation_HandlingUnitButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
                End If

                'Disable Button State
                If _currentState.HasNoLocationIDFilter Then
                    .AddStockLocation_HandlingUnitButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
                End If

                'Disable Button State
                If _currentState.HasNoGridData Then
                    ' Export is denied when there are no rows to report.
                    .ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
                End If

                'Finally apply the state change for each control
                .AddStockLocation_HandlingUnitButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                ' GridTab gets no state rule of its own here; it is only reset and reapplied.
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region
End Class
End Namespace
