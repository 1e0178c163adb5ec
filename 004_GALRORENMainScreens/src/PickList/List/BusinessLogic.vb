Imports RalnoRo
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base

Namespace PickList.List
    ''' <summary>
    ''' Event handling for the pick list list screen. It holds the values saved while a reference
    ''' locks the other filters, and reaches every other piece of state through the screen
    ''' configuration.
    ''' </summary>
    Public Class BusinessLogic

#Region "Class Structure"

        ''' <summary>
        ''' Screen configuration; all fields, the data binder and the screen flags used here are
        ''' reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "State"

        ''' <summary>
        ''' Recomputed on every RefreshState and exposed read-only through CurrentState.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "Methods - New"

        Public Sub New(config As Configuration)

            Me._cfg = config

        End Sub

#End Region

#Region "Methods - Events"

#Region "Areas - Buttons"

        ''' <summary>
        ''' The new pick list starts from the current From/To location and stock location filters.
        ''' The status, reference, name and date filters are not passed on.
        ''' </summary>
        Public Sub ADDPICKLISTBUTTON_Click(sender As Object, e As EventArgs)

            With Me._cfg.Fields

                'Open New Screen
                App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters() With {
                    .FromLocationID = Me._cfg.Fields.FromLocationIDFilterComboBox.SelectedValue,
                    .FromStockLocationID = Me._cfg.Fields.FromStockLocationIDFilterComboBox.SelectedValue,
                    .ToLocationID = Me._cfg.Fields.ToLocationIDFilterComboBox.SelectedValue,
                    .ToStockLocationID = Me._cfg.Fields.ToStockLocationIDFilterComboBox.SelectedValue}, False)

            End With

        End Sub

        ''' <summary>
        ''' The report is built from the current filter values, not from rows already in the grid.
        ''' RefreshState marks this button Unavailable whenever the grid cache is empty, which is
        ''' the case after any filter change until Filter is clicked again.
        ''' </summary>
        Public Sub ExportPickListListButton_Click(sender As Object, e As EventArgs)

            With Me._cfg.Fields
                Try
                    ' Create ReportHelper Class
                    Dim rh As New Reporting.Helpers.ReportHelper(New Common.Reports.PickList.Excel.Report(
                        .FilterPickListStatusIDFilterComboBox.SelectedValue,
                        .PickListRefFilterTextBox.Value,
                        .FromLocationIDFilterComboBox.SelectedValue,
                        .FromStockLocationIDFilterComboBox.SelectedValue,
                        .ToLocationIDFilterComboBox.SelectedValue,
                        .ToStockLocationIDFilterComboBox.SelectedValue,
                        .FilterHandlingUnitStockLocationNameFilterTextBox.Value,
                        .FilterStockCageStockLocationNameFilterTextBox.Value,
                        .FilterDispatchPalletStockLocationNameFilterTextBox.Value,
                        .FilterDeliveryPalletStockLocationNameFilterTextBox.Value,
                        .DateFromFilterDatePicker.Value,
                        .DateToFilterDatePicker.Value))

                    ' Export the report to Excel
                    If Not rh.OpenAsExcel(Nothing, Nothing) Then
                        ' A report that fails without throwing shows the helper's ErrorMessage.
                        WinForms.Helpers.MessageBoxHelper.ShowOK(rh.ErrorMessage, False)
                    End If

                Catch excp As Common.Structures.CacheItemException
                    ' A CacheItemException is logged and its user message is shown.
                    MainForm.LogCustomMethodException(excp, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "ExportPickListListButton_Click")
                    WinForms.Helpers.MessageBoxHelper.ShowOK(excp.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    ' Any other exception is logged and its message is shown.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "ExportPickListListButton_Click")
                    WinForms.Helpers.MessageBoxHelper.ShowOK(ex.Message, False)
                    Exit Sub
                End Try

            End With

        End Sub

#End Region

#Region "Areas - KeyStrokes"

        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With Me._cfg

                    ' Check for Didn't handle key coz already done by ControlStrokeHandler or ScreenCheck types
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If

                    If e.KeyCode = Keys.F4 Then

                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' points at Expand; otherwise it points at Collapse.
                        If WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            Me._cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            Me._cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Exit Sub

                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        ' The shortcut obeys the Filter button's current permission, so Alt+F
                        ' never runs a filter the button itself would not.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Write Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Sender and e are passed as Nothing; FilterButton_Click does not read
                            ' them.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub

                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        ' The shortcut obeys the Clear button's current permission, as Alt+F does
                        ' for Filter.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Write Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub

                    End If

                End With

            Catch excp As Common.Structures.ScreenDataException
                ' ScreenDataException passes its parameter text and user message to the abort.
                ' Other exceptions pass only the exception itself.
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "KeyDown")
            Finally
                ' The screen is closed only when an abort was flagged above or earlier.
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

#End Region

#Region "Areas - Grids"

        ''' <summary>
        ''' Runs when the grid tab is shown. It initialises the grid once, then refills it only when
        ''' the screen is not initialised, the grid is dirty, or Grid_DATA is not valid.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' Ensure whenever Control is visible, it is initialised
            If Not Me._cfg.Fields.Grid.IsInitialised Then
                Me._cfg.Fields.Grid.Initialise()
            End If

            ' Ensure if anything marked the Tabpage as needing to be refilled
            ' or the Datarow return from the DB is not a REAL ROW (Last known issue),
            ' the data is refershed
            ' Actually moved the whole refersh data to here from OnRefresh event, which
            ' adjusted the structure of the screens SELECT INDEX CHANGED Event also
            If Not Me._cfg.IsInitialised OrElse Me._cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                ' The tab is made writable again only after a refill.
                Me._cfg.DataBinder.Refresh_Grid()

                ' All done with the Tab Enable the tab Permissions
                ' (in case Goto dependent Tab, has been disabled
                Me._cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Write

            End If

        End Sub

        ''' <summary>
        ''' This dispatches on the grid button name, and names other than the edit button are
        ''' ignored. Grid_RowDoubleClick also calls it with the edit button's name.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    Case "GRID_EDITPICKLISTBUTTON"

                        ' Verify RowDoubleClick on a Valid Row (i.e. Not a Total Row !!)
                        If row.Value(Fields.Grid_Columns.PickListID) IsNot Nothing Then

                            'Open New Screen
                            App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters() With {.PickListID = CType(row.Value(Fields.Grid_Columns.PickListID), Integer?)}, False)

                        End If


                End Select

            End With

        End Sub

        ''' <summary>
        ''' A double-click opens the details only where the Edit button itself could. On a totals
        ''' row it does nothing, because Grid_ButtonClick checks PickListID.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' RowDoubleClick is triggered before the Button event
                ' Therefore Current Permission Type should be calculate to use
                If .Grid_Columns.EditPickListButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Write OrElse
                        (.Grid_Columns.EditPickListButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Read AndAlso
                         Not .Grid_Columns.EditPickListButton.IsDataAction AndAlso
                         Not .Grid_Columns.EditPickListButton.ControlPermissions.IsModal) Then
                    ' Simulate the Edit Button clicked !!
                    Me.Grid_ButtonClick(sender, "GRID_EDITPICKLISTBUTTON", row)
                End If

            End With

        End Sub

#End Region

#Region "Areas - Filter"

        ''' <summary>
        ''' This validates the dates and then forces a full reload. Dropping the cached grid data
        ''' makes Refresh query again even when the filters are unchanged.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With Me._cfg.Fields

                ' If data is invalid then abort the refresh
                Dim errMsgs As New List(Of String)

                ' A nullable comparison with an empty date gives Nothing, which If treats as
                ' False, so the order check only applies when both dates are set. For example,
                ' From 10/03 with To 05/03 gives the error, while From 10/03 with no To passes.
                If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
                    errMsgs.Add("'From Date' cannot be after 'To Date'")
                End If

                ' If any Errors, abort Refresh
                If errMsgs.Count > 0 Then
                    WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errMsgs), False)
                    Exit Sub
                End If

                ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                Grid_DATA.CacheItem = Nothing

                ' Set this before Refresh so the refresh sees an explicit filter request.
                Me._cfg.IsFilterButtonClicked = True

                ' Perform the Whole Refresh
                Me._cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' This returns every filter to its empty state, drops any reference lock and reloads with
        ''' IsFilterButtonClicked False.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With Me._cfg.Fields

                ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                Grid_DATA.CacheItem = Nothing

                ' Reset all Filters to Original (Extended State will handle
                ' But the specifics on what the default value should be, KNOWN ONLY to SCREEN)
                Me._cfg.SpawnParameters = New SpawnParameters

                ' Reset all Super Filters to original state
                Me.ResetSuperFilterValues()

                ' The status combo is cleared with -1, while the other combos are cleared with
                ' Nothing.
                .FilterPickListStatusIDFilterComboBox.SelectedValue = -1
                ' The lock values were reset just above. If emptying the reference runs its change
                ' handler, the restore it performs brings back blanks rather than the filters
                ' saved when a reference was typed.
                .PickListRefFilterTextBox.Value = Nothing
                .FromLocationIDFilterComboBox.SelectedValue = Nothing
                .FromStockLocationIDFilterComboBox.SelectedValue = Nothing
                .ToLocationIDFilterComboBox.SelectedValue = Nothing
                .ToStockLocationIDFilterComboBox.SelectedValue = Nothing
                .FilterHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                .FilterStockCageStockLocationNameFilterTextBox.Value = Nothing
                .FilterDispatchPalletStockLocationNameFilterTextBox.Value = Nothing
                .FilterDeliveryPalletStockLocationNameFilterTextBox.Value = Nothing
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing

                ' Cleared before Refresh so the reload is not treated as an explicit filter
                ' request.
                Me._cfg.IsFilterButtonClicked = False

                ' Perform the Whole Refresh
                Me._cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Focus moves to the first control of the content panel so it does not stay in the
        ''' collapsed filter panel. This requires the content panel to be a TableLayoutPanel with at
        ''' least one control; otherwise the cast or Item(0) throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)

            ' If the Previous control has a status of 'Disabled' until Grid is populated, it should move to Refresh button etc.
            Me._cfg.SelectNextControl(CType(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)

        End Sub

        ''' <summary>
        ''' Focus returns to the first filter once the panel is open.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)

            ' Invoke Auto Select forst control
            Me._cfg.SelectFirstFilter()

        End Sub

#End Region

#Region "Areas - Criteria"

        ''' <summary>
        ''' Every filter change handler follows this sequence. It gates the Filter button on
        ''' Filters_IsValid and drops the cached grid data. Once the screen is initialised, it also
        ''' clears IsFilterButtonClicked and hides the content panel. It then calls RefreshState. A
        ''' failure flags the screen for abort, and the Finally block closes it through
        ''' ScreenCriticalError.
        ''' </summary>
        Public Sub FilterPickListStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterPickListStatusIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterPickListStatusIDFilterComboBox_SelectedValueChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' True while a pick list reference is entered. It makes the snapshot of the other filters
        ''' happen once per entry. Without it, the second keystroke would save the already-cleared
        ''' Nothing values over the real ones, and emptying the reference would restore nothing.
        ''' </summary>
        Dim _isPickListRefSuperFilterActive As Boolean

        ''' <summary>
        ''' These hold the values the other filters had when a reference was first typed, and are
        ''' written back when the reference is emptied. They are Nullable or String because any
        ''' filter may be blank.
        ''' </summary>
        Private _FilterPickListStatusIDLockValue As Nullable(Of Integer)
        Private _FromLocationIDLockValue As Nullable(Of Integer)
        Private _FromStockLocationIDLockValue As Nullable(Of Integer)
        Private _ToLocationIDLockValue As Nullable(Of Integer)
        Private _ToStockLocationIDLockValue As Nullable(Of Integer)
        Private _FilterHandlingUnitStockLocationNameLockValue As String
        Private _FilterStockCageStockLocationNameLockValue As String
        Private _FilterDispatchPalletStockLocationNameLockValue As String
        Private _FilterDeliveryPalletStockLocationNameLockValue As String
        Private _DateFromLockValue As Nullable(Of DateTime)
        Private _DateToLockValue As Nullable(Of DateTime)

        Public Sub PickListRefFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' The reference is empty, so unlock and write back the saved values. This
                    ' branch runs on every change that leaves the box empty, not only the first
                    ' one. After ResetSuperFilterValues the saved values are all Nothing, so a
                    ' write-back then blanks the filters.
                    If .PickListRefFilterTextBox.Value Is Nothing Then

                        ' UnLock the additional Filter, for Super Filters
                        Me._isPickListRefSuperFilterActive = False

                        ' Definitely Some Cache and Reset Of Other Filter Values

                        ' Put Back to whatever the values were entered
                        .FilterPickListStatusIDFilterComboBox.SelectedValue = Me._FilterPickListStatusIDLockValue
                        ' Each location is restored before its stock location. The location change
                        ' handler empties the stock location and reloads its list, so the reverse
                        ' order would wipe out the restored stock location.
                        .FromLocationIDFilterComboBox.SelectedValue = Me._FromLocationIDLockValue
                        .FromStockLocationIDFilterComboBox.SelectedValue = Me._FromStockLocationIDLockValue
                        .ToLocationIDFilterComboBox.SelectedValue = Me._ToLocationIDLockValue
                        .ToStockLocationIDFilterComboBox.SelectedValue = Me._ToStockLocationIDLockValue
                        .FilterHandlingUnitStockLocationNameFilterTextBox.Value = Me._FilterHandlingUnitStockLocationNameLockValue
                        .FilterStockCageStockLocationNameFilterTextBox.Value = Me._FilterStockCageStockLocationNameLockValue
                        .FilterDispatchPalletStockLocationNameFilterTextBox.Value = Me._FilterDispatchPalletStockLocationNameLockValue
                        .FilterDeliveryPalletStockLocationNameFilterTextBox.Value = Me._FilterDeliveryPalletStockLocationNameLockValue
                        .DateFromFilterDatePicker.Value = Me._DateFromLockValue
                        .DateToFilterDatePicker.Value = Me._DateToLockValue

                        ' This only lifts the super-filter layer. The dependency setting on the
                        ' stock location combos stays as the location handlers left it.
                        .FilterPickListStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .FromStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .ToStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .FilterHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .FilterStockCageStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .FilterDispatchPalletStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .FilterDeliveryPalletStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                        .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write

                    Else

                        ' Check to see if this value was just entered or already was
                        If Not Me._isPickListRefSuperFilterActive Then

                            ' Lock the additional Filter, for Super Filters
                            Me._isPickListRefSuperFilterActive = True

                            ' The snapshot is taken before any field is cleared below. Reversing
                            ' the two blocks would save only Nothing. It also has to run before
                            ' From/To location are cleared, because the location change handler
                            ' empties the matching stock location.
                            Me._FilterPickListStatusIDLockValue = .FilterPickListStatusIDFilterComboBox.SelectedValue
                            Me._FromLocationIDLockValue = .FromLocationIDFilterComboBox.SelectedValue
                            Me._FromStockLocationIDLockValue = .FromStockLocationIDFilterComboBox.SelectedValue
                            Me._ToLocationIDLockValue = .ToLocationIDFilterComboBox.SelectedValue
                            Me._ToStockLocationIDLockValue = .ToStockLocationIDFilterComboBox.SelectedValue
                            Me._FilterHandlingUnitStockLocationNameLockValue = .FilterHandlingUnitStockLocationNameFilterTextBox.Value
                            Me._FilterStockCageStockLocationNameLockValue = .FilterStockCageStockLocationNameFilterTextBox.Value
                            Me._FilterDispatchPalletStockLocationNameLockValue = .FilterDispatchPalletStockLocationNameFilterTextBox.Value
                            Me._FilterDeliveryPalletStockLocationNameLockValue = .FilterDeliveryPalletStockLocationNameFilterTextBox.Value
                            Me._DateFromLockValue = .DateFromFilterDatePicker.Value
                            Me._DateToLockValue = .DateToFilterDatePicker.Value

                            ' Definitely Some Cache and Reset Of Other Filter Values
                            .FilterPickListStatusIDFilterComboBox.SelectedValue = Nothing
                            .FromLocationIDFilterComboBox.SelectedValue = Nothing
                            .FromStockLocationIDFilterComboBox.SelectedValue = Nothing
                            .ToLocationIDFilterComboBox.SelectedValue = Nothing
                            .ToStockLocationIDFilterComboBox.SelectedValue = Nothing
                            .FilterHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                            .FilterStockCageStockLocationNameFilterTextBox.Value = Nothing
                            .FilterDispatchPalletStockLocationNameFilterTextBox.Value = Nothing
                            .FilterDeliveryPalletStockLocationNameFilterTextBox.Value = Nothing
                            .DateFromFilterDatePicker.Value = Nothing
                            .DateToFilterDatePicker.Value = Nothing

                            ' Read locks every other filter while a reference is active, so the
                            ' reference is the only criterion left editable.
                            .FilterPickListStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .FromStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .ToStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .FilterHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .FilterStockCageStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .FilterDispatchPalletStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .FilterDeliveryPalletStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read
                            .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Read

                        End If

                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "PickListRefFilterTextBox_TextChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "PickListRefFilterTextBox_TextChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' On top of the shared sequence, this reloads the From stock location list for the chosen
        ''' location. A failed load aborts the screen.
        ''' </summary>
        Public Sub FromLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' The old stock location belongs to the previous location, so it is cleared on
                    ' every location change, including a change to no location.
                    .FromStockLocationIDFilterComboBox.SelectedValue = Nothing

                    If .FromLocationIDFilterComboBox.SelectedValue.HasValue Then

                        ' Apply Filter to Combo Box Of Stock Location IDs Based on the above selected Location NOW
                        FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.[Get](False, .FromLocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                        ' A failed lookup becomes a ScreenDataException, so the catch below aborts
                        ' the screen with its user message.
                        If Not FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM, False, False)
                        End If

                        ' Events are suppressed while the list is rebound, so the stock location
                        ' change handler does not run mid-load. The flag is a shared setting, so
                        ' it is turned off straight after.
                        WinForms.Settings.WFSV.IsSuppressEvents = True
                        .FromStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                        WinForms.Settings.WFSV.IsSuppressEvents = False

                        ' Write when a location is chosen and Read when none is, so a stock
                        ' location can only be picked within a location.
                        .FromStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Write

                    Else

                        ' Re-instantiated as Blank Combo Box for Stock Location IDs if above selction is Nothing (No Area/Location selected)
                        .FromStockLocationIDFilterComboBox.Clear()

                        .FromStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Read

                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FromLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FromLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This runs only the shared filter-change sequence; no other field depends on this combo.
        ''' </summary>
        Public Sub FromStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FromStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FromStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This mirrors the From location handler for the To side.
        ''' </summary>
        Public Sub ToLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' The previous stock location belongs to the old To location, so it is always
                    ' cleared first.
                    .ToStockLocationIDFilterComboBox.SelectedValue = Nothing

                    If .ToLocationIDFilterComboBox.SelectedValue.HasValue Then

                        ' Apply Filter to Combo Box Of Stock Location IDs Based on the above selected Location NOW
                        FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.[Get](False, .ToLocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                        ' A failed lookup aborts the screen through the catch below.
                        If Not FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM, False, False)
                        End If

                        ' Events are suppressed only for the rebind and turned off again straight
                        ' after, since the flag is shared.
                        WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ToStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                        WinForms.Settings.WFSV.IsSuppressEvents = False

                        ' Write when a To location is chosen and Read when none is.
                        .ToStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Write

                    Else

                        ' Re-instantiated as Blank Combo Box for Stock Location IDs if above selction is Nothing (No Area/Location selected)
                        .ToStockLocationIDFilterComboBox.Clear()

                        .ToStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Read

                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "ToLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "ToLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This runs only the shared filter-change sequence; no other field depends on this combo.
        ''' </summary>
        Public Sub ToStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "ToStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "ToStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This runs only the shared filter-change sequence on every text change.
        ''' </summary>
        Public Sub FilterHandlingUnitStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterHandlingUnitStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterHandlingUnitStockLocationNameFilterTextBox_TextChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This runs only the shared filter-change sequence on every text change.
        ''' </summary>
        Public Sub FilterStockCageStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterStockCageStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterStockCageStockLocationNameFilterTextBox_TextChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This runs only the shared filter-change sequence on every text change.
        ''' </summary>
        Public Sub FilterDispatchPalletStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterDispatchPalletStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterDispatchPalletStockLocationNameFilterTextBox_TextChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' This runs only the shared filter-change sequence on every text change.
        ''' </summary>
        Public Sub FilterDeliveryPalletStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterDeliveryPalletStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "FilterDeliveryPalletStockLocationNameFilterTextBox_TextChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' No From/To order check happens here; FilterButton_Click does it.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' No From/To order check happens here; FilterButton_Click does it.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try

                With Me._cfg.Fields

                    ' Turn Buttons ON  if the data is valid to filter/search
                    ' Turned OFF if Super Filer has to be fully setup for processing/valid filter for Load
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Invoke the reset of Data on the Grid (Like 'Force CodeTable Refresh'
                    Grid_DATA.CacheItem = Nothing

                    ' If during INIT Abort events, ensure CONTENT Panel remains invisible
                    If Me._cfg.IsInitialised Then

                        ' A filter on Screen has changed, therefore the OnRefresh event wioll refresh the
                        ' For OnRefreh event, if this is TRUE and datarow is NOT bound Or CellSets is empty
                        '     then this condition equates to an AUTO MODE set-up for refresh display data
                        Me._cfg.IsFilterButtonClicked = False

                        ' If currently showing, hide the Grids etc till Filter button is clicked
                        ' Because the data is out of date for updates (however in Auto Mode, at least the visible layout fo the
                        ' Screen is the same (namely only the content panel is hidden (if previously visible).
                        Me._cfg.SetContentPanelVisibility(False)
                    End If

                    Me.RefreshState()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' A date outside the picker's MinValue..MaxValue range is reported and cleared when focus
        ''' leaves, rather than kept.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With Me._cfg.Fields

                If .DateFromFilterDatePicker.Value.HasValue Then

                    If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"'From Date' cannot be before {.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                        .DateFromFilterDatePicker.Value = Nothing
                    End If

                End If

                ' HasValue is tested again because the block above may already have cleared the
                ' value.
                If .DateFromFilterDatePicker.Value.HasValue Then

                    If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"'From Date' cannot be after {.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                        .DateFromFilterDatePicker.Value = Nothing
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' This applies the same range rule as the From picker, checked on leaving the picker.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With Me._cfg.Fields

                If .DateToFilterDatePicker.Value.HasValue Then

                    If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"'To Date' cannot be before {.DateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                        .DateToFilterDatePicker.Value = Nothing
                    End If

                End If

                ' HasValue is tested again because the block above may already have cleared the
                ' value.
                If .DateToFilterDatePicker.Value.HasValue Then

                    If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"'To Date' cannot be after {.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                        .DateToFilterDatePicker.Value = Nothing
                    End If

                End If

            End With

        End Sub

#End Region

#End Region

#Region "Methods - Refresh"

        ''' <summary>
        ''' This drops the reference lock and its saved values and unlocks every other filter.
        ''' ClearFilterButton_Click calls it before emptying the reference box, so nothing saved can
        ''' be brought back afterwards.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()

            With Me._cfg.Fields

                ' UnLock the additional Filter, for Super Filters
                Me._isPickListRefSuperFilterActive = False

                ' Cleanup Super Filter 
                Me._FilterPickListStatusIDLockValue = Nothing
                Me._FromLocationIDLockValue = Nothing
                Me._FromStockLocationIDLockValue = Nothing
                Me._ToLocationIDLockValue = Nothing
                Me._ToStockLocationIDLockValue = Nothing
                Me._FilterHandlingUnitStockLocationNameLockValue = Nothing
                Me._FilterStockCageStockLocationNameLockValue = Nothing
                Me._FilterDispatchPalletStockLocationNameLockValue = Nothing
                Me._FilterDeliveryPalletStockLocationNameLockValue = Nothing
                Me._DateFromLockValue = Nothing
                Me._DateToLockValue = Nothing

                .FilterPickListStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .FromStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .ToStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .FilterHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .FilterStockCageStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .FilterDispatchPalletStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .FilterDeliveryPalletStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write
                .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = WinForms.Security.PermissionType.Write

            End With

        End Sub

        ''' <summary>
        ''' The State is built only from whether the grid cache holds data.
        ''' </summary>
        Protected Function GetState() As State

            With Me._cfg.Fields

                ' This is True when there is no cache item or its data is empty. OrElse stops
                ' .Data being read on a Nothing cache item. Every filter handler sets the cache
                ' item to Nothing before calling RefreshState, so any filter change leaves export
                ' unavailable until the grid is loaded again.
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With

        End Function

        ''' <summary>
        ''' This rebuilds the state-driven permissions of the grid tab and the export button from
        ''' the current grid cache. Failures flag the screen for abort and close it in the Finally
        ''' block.
        ''' </summary>
        Public Sub RefreshState()

            Try

                'ALWAYS: Set the Current State to the system
                With Me._cfg.Fields

                    ' The state is taken first, so the checks below see any cache change the
                    ' caller has just made.
                    Me._currentState = Me.GetState

                    ' Because GRID PERMISSIONS are calculated, reset back to its original starting point !!!
                    .GridTab.ControlPermissions.ResetState()

                    ' ResetState is what makes the export button available again once data is
                    ' loaded. The block below only ever sets Unavailable and never sets Write
                    ' back.
                    .ExportPickListListButton.ControlPermissions.ResetState()

                    ' **** Enable Dependent Buttons ****
                    ' Disable Menu Button because currently Grid is not yet populated
                    If Me._currentState.HasNoGridData Then
                        .ExportPickListListButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Unavailable
                    End If

                    ' Apply the Read/Write/Unavailable permission type set above
                    .ExportPickListListButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch excp As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickList\PickList.List\BusinessLogic.vb", "RefreshState")
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

#End Region

    End Class
End Namespace
