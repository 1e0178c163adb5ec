' Runs a screen that lists client SIM/IMEI rows in an editable grid behind a filter panel, with
' buttons to open related editor screens and to export the filtered set to Excel. Filter-change
' handlers clear the cached grid data and hide the content until Filter is pressed, which
' refreshes the screen through the shared configuration object. Grid edits write a per-row
' validity flag, and Main_RefreshControlPermissions turns binder and grid dirtiness into modal
' locking of menus, other windows and filters, and decides whether Save and Cancel are available.
' RefreshState and RefreshState_Grid derive a State from the bound fields to hide buttons that do
' not apply. Apart from the export, the handlers that trap exceptions pass them to
' SetAbortAndClose and then report a critical screen error.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Base.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Asset.Details
Imports GALROREN.Common.Reports.ClientSIMIMEI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.Reporting.Interfaces
Imports Editor = GALROREN.Main.Screens.ExcelImport_ClientSIMIMEI.Editor
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Constants.View
Namespace ClientSIMIMEINo.Details
''' <summary>
''' Holds no screen data of its own: controls, the binder and the screen flags are all reached
''' through _cfg. Only _currentState and the static dirty flag in Main_RefreshControlPermissions are
''' kept per instance.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration given at construction. It supplies Fields, DataBinder, the
    ''' IsInitialised and IsAbortAndClose flags and Refresh, so every method here acts on that one
    ''' screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Written only by RefreshState and keeps its default value until RefreshState first runs.
    ''' RefreshState_Grid computes its own State and does not update this field.
    ''' </summary>
    Dim _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property


#Region " Screen Event Handlers "

    ''' <summary>
    ''' Opens the Excel import editor as a dialog for the screen's ClientID. If the dialog was not
    ''' cancelled and returned a ClientID with a value, the client SIM/IMEI details screen is then
    ''' opened for that client.
    ''' </summary>
    Public Sub MAIN_EDITEXCELIMPORT_CLIENTSIMIMEIBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim screenResult As ScreenResult
        Dim fields = _cfg.Fields

        screenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})

        ' The cast runs before the Cancel check, so the returned Fields must be Editor.Fields or
        ' Nothing in every case, including a cancelled dialog.
        Dim editorFields As Editor.Fields = CType(screenResult.Fields, Editor.Fields)

        If screenResult.Result <> DialogResult.Cancel Then
            ' A returned ClientID with no value opens nothing, even when the dialog was confirmed.
            If editorFields.ClientID.HasValue Then MainForm.OpenScreen(GetType(ClientSIMIMEI.Details.Configuration), New ClientSIMIMEI.Details.SpawnParameters With {.ClientID = editorFields.ClientID})
        End If


    End Sub

    ''' <summary>
    ''' Unlike the import handler, this calls OpenScreen directly with the screen's own ClientID and
    ''' reads no result back.
    ''' </summary>
    Public Sub MAIN_EDITCLIENTSIMIMEIBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fields = _cfg.Fields
        App.MainForm.OpenScreen(GetType(ClientSIMIMEI.Details.Configuration), New ClientSIMIMEI.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
    End Sub


    ''' <summary>
    ''' Builds an Excel report from the current filter values (client, search text, used-date range,
    ''' used and unused flags) and opens it. When OpenAsExcel returns false, the helper's
    ''' ErrorMessage is shown.
    ''' </summary>
    Public Sub ExportClientSIMIMEIReportButton_Click(sender As Object, e As EventArgs)

        Dim reportHelper As ReportHelper
        Dim fields As Fields = _cfg.Fields

        Try

            ' The values are passed positionally, straight from the controls, so their order must
            ' match the Excel.Report constructor.
            reportHelper = New ReportHelper(New Excel.Report(fields.ClientIDFilterComboBox.SelectedValue, CType(fields.DBSearchTextFilterTextBox.Value, String), fields.UsedFromDateFilterDatePicker.Value, fields.UsedToDateFilterDatePicker.Value, fields.IsUsedFilterCheckBox.IsChecked.Value, fields.IsUnusedFilterCheckBox.IsChecked.Value))

            If Not reportHelper.OpenAsExcel() Then
                MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
            End If
        Catch ex As CacheItemException

            ' This Catch must stay ahead of the general Exception one, because VB uses the first
            ' matching Catch. It shows the exception's UserErrorMessage instead of the raw
            ' message, and the method name passed identifies where the failure was logged.
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientSIMIMEINo\ClientSIMIMEINo.Details\BusinessLogic.vb", "ExportClientSIMIMEIReportButton_Click")
            MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            Exit Sub

        Catch ex As Exception

            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientSIMIMEINo\ClientSIMIMEINo.Details\BusinessLogic.vb", "ExportClientSIMIMEIReportButton_Click")
            MessageBoxHelper.ShowOK(ex.Message)
            Exit Sub

        End Try

        fields = Nothing

    End Sub


    ''' <summary>
    ''' Maps keyboard shortcuts for the screen. Each recognised key leaves through Exit Sub, so one
    ''' key event triggers at most one action, and the Finally block still runs on those exits.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try

            With _cfg

                '-----------------------------------------
                ' Check Non-Data Actions First...
                '-----------------------------------------

                ' F12....

                If e.KeyCode = Keys.F12 Then
                    ' F12 only moves focus to Save on the Main tab. Unlike Alt+S, it does not run
                    ' the save.
                    Select Case .Fields.Tabs.SelectedTab

                        Case "Main"
                            _cfg.Fields.MainSaveButton.Select()

                    End Select

                    Exit Sub

                End If

                ' Alt + S...

                If (e.Alt And e.KeyCode = Keys.S) Then
                    ' The current permission is checked first, so the shortcut cannot save while
                    ' Save is disabled or hidden. And on two Booleans gives the same result as
                    ' AndAlso in this test.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        Select Case .Fields.Tabs.SelectedTab

                            Case "Main"
                                .Fields.MainSaveButton.Select()
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                        End Select
                    End If

                    Exit Sub

                End If


                ' F11....

                If e.KeyCode = Keys.F11 Then
                    ' F11 likewise only moves focus to Cancel on the Main tab.
                    Select Case .Fields.Tabs.SelectedTab

                        Case "Main"
                            _cfg.Fields.MainCancelButton.Select()

                    End Select

                    Exit Sub

                End If

                ' Alt + C...

                If (e.Alt And e.KeyCode = Keys.C) Then
                    ' Alt+C runs CancelButton_Click, which refreshes the screen and drops unsaved
                    ' edits, and only when Cancel is enabled.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        Select Case .Fields.Tabs.SelectedTab

                            Case "Main"
                                .Fields.MainCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                        End Select
                    End If

                    Exit Sub

                End If

                ' Filter...

                ' F4....

                If e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded filter column means the panel is collapsed, so Expand
                    ' is highlighted; otherwise Collapse is highlighted. Neither button is clicked
                    ' here.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                    Exit Sub

                End If


                ' Alt + F...

                If (e.Alt And e.KeyCode = Keys.F) Then
                    ' Alt+F runs the full filter click, including its date-order check, only while
                    ' the Filter button is enabled. That button is DisabledElseHidden while
                    ' filters are invalid or edits are pending.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                    Exit Sub

                End If

                ' Alt + L...

                If (e.Alt And e.KeyCode = Keys.L) Then
                    ' Alt+L clears all filters through ClearFilterButton_Click, subject to the
                    ' Clear button's permission, which is also locked while the screen has unsaved
                    ' edits.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If

                    Exit Sub

                End If

            End With


        Catch ex As ScreenDataException

            ' ScreenDataException carries a parameter text and a user message, which are forwarded
            ' to the abort so they can be reported.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' Both Catch paths only flag the abort. The critical-error report happens here, so it
            ' runs once however the block exits.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region

#Region " Grid "

    ''' <summary>
    ''' Prepares the grid when the Main tab is refreshed. The grid is initialised once, its state
    ''' permissions are reapplied every time, and data is reloaded only when needed.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' Runs on every refresh, even when no reload follows, so the Edit Asset column keeps
        ' tracking whether a ClientID is present.
        _cfg.BusinessLogic.RefreshState_Grid()


        ' Reloads only while the screen is still initialising, when the grid holds unsaved edits,
        ' or when the cached grid data is no longer valid. The filter handlers clear that cache,
        ' so a filter change forces a reload here.
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

            _cfg.DataBinder.Refresh_Grid()
            ' The grid's dependency permission is set to Enabled only on the reload path.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        End If

    End Sub


    ''' <summary>
    ''' Reapplies the grid's own permissions and the Edit Asset column's visibility from a freshly
    ''' computed State.
    ''' </summary>
    Public Sub RefreshState_Grid()

        Try

            With _cfg.Fields
                ' Uses a local State rather than _currentState, so this works even before
                ' RefreshState has run.
                Dim state = Me.GetState
                .Grid.ControlPermissions.ResetState()

                Fields.Grid_Columns.EditAssetButton.ControlPermissions.ResetState()

                ' Without a ClientID the Edit Asset column is made invisible. The reset above runs
                ' first, so an earlier Invisible setting does not carry over once a ClientID is
                ' present.
                If state.HasNoClientID Then Fields.Grid_Columns.EditAssetButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

                Fields.Grid_Columns.EditAssetButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Called after any grid change. The row's validity is stored in its COLUMN_ISVALID cell for
    ''' Grid_IsValid to scan, then permissions are refreshed as a GridEdit so the grid's own modal
    ''' permission is left alone.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

        ' A Nothing row skips the flag update but still refreshes permissions.
        If (row IsNot Nothing) Then row(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        Me.Main_RefreshControlPermissions(UserInteractionType.GridEdit, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Handles the grid's button columns by name; any other name does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields
            Select Case buttonName

                Case "GRID_EDITASSETBUTTON"
                    ' Rows without a ClientSIMIMEIID do not open the asset screen. Otherwise the
                    ' row's AssetID is passed to it.
                    If row(Fields.Grid_Columns.ClientSIMIMEIID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(Asset.Details.Configuration), New Asset.Details.SpawnParameters With {.AssetID = row(Fields.Grid_Columns.AssetID)})
                    End If

                Case "GRID_DELETEBUTTON"

                    ' A row that is neither newly added nor carries an ID cannot be acted on. The
                    ' message is shown and the grid is left unchanged.
                    If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientSIMIMEIID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    ' Rows with no ID (Nothing or DBNull) are removed outright. Rows with an ID
                    ' only have COLUMN_ISDELETED toggled, so a second click undoes the first:
                    ' False becomes True, then True returns to False.
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientSIMIMEIID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientSIMIMEIID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    .Grid.RepaintCurrentRow()
                    ' The grid is marked dirty in both cases. Grid_GridChanged then revalidates
                    ' the current row and refreshes Save, Cancel and the modal lock.
                    .Grid.IsDirty = True

                    Grid_GridChanged(.Grid, .Grid.CurrentRow)
            End Select
        End With


    End Sub

    ''' <summary>
    ''' Reacts only to clicks on the error button column of a row whose error flag is set.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields

            ' AndAlso skips reading the error flag for clicks on other columns.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                ' Shows the stored error text, or a fallback message when that text is empty.
                If row(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CType(row(Fields.Grid_Columns.COLUMN_ERRORTEXT), String))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Double-click is a shortcut for Edit Asset. It fires only when the row's IsUsed value is true
    ''' and the button is either Enabled, or DisabledElseReadOnly while being neither a data action
    ''' nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

        With _cfg.Fields

            ' Check data permissions on grid...

            If _
                (Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
                 (Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.DisabledElseReadOnly AndAlso _
                  Not Fields.Grid_Columns.EditAssetButton.IsDataAction AndAlso _
                  Not Fields.Grid_Columns.EditAssetButton.ControlPermissions.IsModal)) _
            AndAlso row(Fields.Grid_Columns.IsUsed) Then

                ' Going through Grid_ButtonClick keeps the ClientSIMIMEIID check in one place.
                Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
            End If

        End With

    End Sub


#End Region

#Region " Filter "

    ''' <summary>
    ''' Validates the date range, then clears the cached grid data, records that Filter was pressed
    ''' and refreshes the screen, so the grid reloads with the new filters.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim fields = _cfg.Fields
        Dim messageList As New List(Of String)

        'check the validation is correct for the dates
        If fields.UsedFromDateFilterDatePicker.Value > fields.UsedToDateFilterDatePicker.Value Then
            ' Comparing two nullable dates gives Nothing when either one is empty, and If treats
            ' that as false. The check therefore applies only when both dates are set; a From date
            ' one day after the To date adds this message.
            messageList.Add("'Used From Date' cannot be after 'Used To Date'")
        End If

        ' Messages are collected in a list and joined with line breaks, so further checks can
        ' share one box. Any message stops the filter.
        If messageList.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbCrLf, messageList))
            Exit Sub
        End If


        ' Clearing the cache first makes the refresh reload the rows instead of reusing cached
        ' ones.
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Clears the cached data, resets the spawn parameters and every filter control to empty or
    ''' unticked, and refreshes with IsFilterButtonClicked set to false.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            ' A new default SpawnParameters replaces the ones the screen was opened with, so the
            ' refresh starts from defaults.
            _cfg.SpawnParameters = New SpawnParameters

            .ClientIDFilterComboBox.SelectedValue = Nothing

            .DBSearchTextFilterTextBox.Value = Nothing
            .UsedFromDateFilterDatePicker.Value = Nothing
            .UsedToDateFilterDatePicker.Value = Nothing

            .IsUsedFilterCheckBox.IsChecked = False
            .IsUnusedFilterCheckBox.IsChecked = False

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With


    End Sub


    ''' <summary>
    ''' Collapses the filter panel and moves focus to the first control of the content panel, so
    ''' focus is not left in the collapsed filters.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' Requires the content panel to be a TableLayoutPanel with at least one child control,
        ' because the cast and Item(0) depend on both.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Each filter-change handler follows the same steps. Filter is enabled only while the binder's
    ''' filters are valid, and the cached grid data is cleared. Once the screen is initialised,
    ''' IsFilterButtonClicked is cleared and the content is hidden, so stale rows stay out of view
    ''' until Filter is pressed again.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' Is the filter button...
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
                End If

                ' We need to reset the Data in the Grid if the Filters change....

                Grid_DATA.CacheItem = Nothing

                ' During initialisation the content is left visible, so values set while the
                ' screen loads do not hide the grid.
                If _cfg.IsInitialised Then

                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)

                End If

                ' RefreshState runs last, so button visibility follows the new filter values.
                RefreshState()

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler, run on every text change, so each keystroke clears
    ''' the cached rows and hides the content.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' Is the filter button...
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
                End If

                ' We need to reset the Data in the Grid if the Filters change....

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

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs the shared filter-change steps. The picker's Min and Max limits are checked separately
    ''' when the control is left.
    ''' </summary>
    Public Sub UsedFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' Is the filter button...
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
                End If

                ' We need to reset the Data in the Grid if the Filters change....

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

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Same steps for the To date. The From/To order is checked only when Filter is pressed.
    ''' </summary>
    Public Sub UsedToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' Is the filter button...
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
                End If

                ' We need to reset the Data in the Grid if the Filters change....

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

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Besides the shared steps, keeps the used and unused boxes exclusive and clears the used-date
    ''' range whenever Used is not ticked.
    ''' </summary>
    Public Sub IsUsedFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
                End If

                ' Not binds more loosely than =, so this reads Not (IsChecked = True), and the
                ' dates are cleared when the box holds False.
                If Not .IsUsedFilterCheckBox.IsChecked = True Then .UsedFromDateFilterDatePicker.Value = Nothing
                If Not .IsUsedFilterCheckBox.IsChecked = True Then .UsedToDateFilterDatePicker.Value = Nothing
                ' Ticking Used unticks Unused, and the Unused handler does the reverse, so ticking
                ' either leaves the other clear.
                If .IsUsedFilterCheckBox.IsChecked = True Then .IsUnusedFilterCheckBox.IsChecked = False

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

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Mirror of the Used handler. Ticking Unused clears both dates and unticks Used; unticking it
    ''' changes nothing else.
    ''' </summary>
    Public Sub IsUnusedFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
                End If


                If .IsUnusedFilterCheckBox.IsChecked = True Then .UsedFromDateFilterDatePicker.Value = Nothing
                If .IsUnusedFilterCheckBox.IsChecked = True Then .UsedToDateFilterDatePicker.Value = Nothing
                If .IsUnusedFilterCheckBox.IsChecked = True Then .IsUsedFilterCheckBox.IsChecked = False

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

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' On leaving the From date, a value outside the picker's MinValue to MaxValue range is
    ''' reported and cleared. The message shows the limit formatted as dd/MM/yyyy.
    ''' </summary>
    Public Sub UsedFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        Dim fields As Fields = _cfg.Fields

        If fields.UsedFromDateFilterDatePicker.Value.HasValue Then
            If fields.UsedFromDateFilterDatePicker.Value < fields.UsedFromDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Used From Date' cannot be before {fields.UsedFromDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                fields.UsedFromDateFilterDatePicker.Value = Nothing
            End If
        End If

        ' HasValue is tested again because the lower-bound branch may already have cleared the
        ' value.
        If fields.UsedFromDateFilterDatePicker.Value.HasValue Then
            If fields.UsedFromDateFilterDatePicker.Value > fields.UsedFromDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Used From Date' cannot be after {fields.UsedFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                fields.UsedFromDateFilterDatePicker.Value = Nothing
            End If
        End If

        fields = Nothing

    End Sub

    ''' <summary>
    ''' Same Min and Max range check and clearing for the To date picker.
    ''' </summary>
    Public Sub UsedToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        Dim fields As Fields = _cfg.Fields

        If fields.UsedToDateFilterDatePicker.Value.HasValue Then
            If fields.UsedToDateFilterDatePicker.Value < fields.UsedToDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Used To Date' cannot be before {fields.UsedToDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                fields.UsedToDateFilterDatePicker.Value = Nothing
            End If
        End If

        If fields.UsedToDateFilterDatePicker.Value.HasValue Then
            If fields.UsedToDateFilterDatePicker.Value > fields.UsedToDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Used To Date' cannot be after {fields.UsedToDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                fields.UsedToDateFilterDatePicker.Value = Nothing
            End If
        End If

        fields = Nothing

    End Sub

#End Region

#Region " Buttons / Cancel / Update / etc..."

    ''' <summary>
    ''' Recomputes Save and Cancel availability on every call. The modal lock on menus, other
    ''' windows, filters, export and edit buttons is reapplied only when the combined dirty state
    ''' changes.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        ' Static keeps the last dirty state across calls and starts False. The first edit (dirty
        ' True) locks everything, later edits skip the block, and a save or cancel that leaves the
        ' screen clean unlocks it.
        Static _previousModalState As Boolean

        With _cfg.Fields

            ' The screen counts as dirty when either the data binder or the grid has unsaved
            ' changes.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            If _cfg.Fields.Grid.IsDirty Then isDirty = True
            Dim gridIsValid As Boolean = True
            If Not Grid_IsValid() Then gridIsValid = False

            ' Modal not ModalReadOnly...
            If Not isDirty = _previousModalState _
            Then
                Dim modalState, modalFilterState As PermissionType
                _previousModalState = isDirty

                App.MainForm.IsModal = isDirty

                ' When dirty, main controls become DisabledElseReadOnly and the filter and action
                ' buttons DisabledElseHidden. When clean, both are Enabled.
                If isDirty Then
                    modalState = PermissionType.DisabledElseReadOnly
                    modalFilterState = PermissionType.DisabledElseHidden
                Else
                    modalState = PermissionType.Enabled
                    modalFilterState = PermissionType.Enabled
                End If

                ' Apply to other windows
                App.MainForm.SetNonActiveWindows(modalState)

                ' Left and Top Menus
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalState
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalState
                ' Filters
                .ClientIDFilterComboBox.ControlPermissions.ModalPermissionType = modalState
                .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = modalState
                .UsedFromDateFilterDatePicker.ControlPermissions.ModalPermissionType = modalState
                .UsedToDateFilterDatePicker.ControlPermissions.ModalPermissionType = modalState
                .IsUsedFilterCheckBox.ControlPermissions.ModalPermissionType = modalState
                .IsUnusedFilterCheckBox.ControlPermissions.ModalPermissionType = modalState
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalFilterState
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalFilterState


                .ExportClientSIMIMEIReportButton.ControlPermissions.ModalPermissionType = modalFilterState


                ' If we aren't in a grid_click then update the grid's permission
                If userInteractionType <> UserInteractionType.GridEdit Then
                    ' Only Global and DataInitialisation change the grid's own modal permission. A
                    ' GridEdit, or any other interaction type, leaves it as it is, so the grid
                    ' stays editable while it is being edited.
                    If userInteractionType = UserInteractionType.Global Then
                        .Grid.ControlPermissions.ModalPermissionType = modalState
                    ElseIf userInteractionType = UserInteractionType.DataInitialisation Then
                        .Grid.ControlPermissions.ModalPermissionType = modalState
                    End If
                End If

                .Main_EditExcelImport_ClientSIMIMEIButton.ControlPermissions.ModalPermissionType = modalFilterState

                .Main_EditClientSIMIMEIButton.ControlPermissions.ModalPermissionType = modalFilterState


                ' Edit Asset gets modalState, so while the screen is dirty it is
                ' DisabledElseReadOnly, which Grid_RowDoubleClick still accepts for non-data,
                ' non-modal actions.
                Fields.Grid_Columns.EditAssetButton.ControlPermissions.ModalPermissionType = modalState


            End If

            ' Not gridIsValid = False parses as Not (gridIsValid = False), which is just
            ' gridIsValid. Save is therefore enabled only when there are changes and the grid is
            ' valid.
            If isDirty AndAlso Not gridIsValid = False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
            End If

            ' Cancel needs only unsaved changes, whether or not they are valid.
            If isDirty Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledElseHidden
            End If

            ' The grid's permissions are applied last, so the modal and state settings above take
            ' effect together.
            .Grid.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' Treats a hidden grid or one with no data as valid. Otherwise it scans the COLUMN_ISVALID
    ''' flags written by Grid_GridChanged.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields
            Dim dt As DataTable

            ' Every row must have no Errors...

            With .Grid

                If .ControlPermissions.CurrentPermissionType = PermissionType.Invisible OrElse _
                       .Data Is Nothing Then

                    Return True

                Else

                    dt = .Data

                    ' A row whose stored flag is False counts as invalid.
                    Dim hasInvalidRow As Boolean = dt.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                    ' When no stored flag is invalid but the grid is dirty, the result comes from
                    ' checking the current row afresh instead.
                    If Not hasInvalidRow AndAlso .IsDirty Then
                        Return Grid_RowIsValid(.CurrentRow(True))
                    Else
                        Return Not hasInvalidRow
                    End If

                End If

            End With

        End With


    End Function

    ''' <summary>
    ''' Returns False only for a Nothing row; any actual row is reported valid.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

        With _cfg.Fields

            If row Is Nothing Then
                Return False

            Else
                Dim rowIsDeleted As Boolean = row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)
            End If

            Return True

        End With

    End Function

#End Region

#Region " Screen State "


    ''' <summary>
    ''' Builds a State from three bound values, in constructor order: the import flag matched
    ''' against True through ExactMatch, whether ClientID is empty, and the no-import flag matched
    ''' the same way.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Return New State(
                                ExactMatch(.HasClientSIMIMEIImport, True),
                                 .ClientID.HasValue = False,
                                 ExactMatch(.HasNoClientSIMIMEIImport, True))

        End With

    End Function

    ''' <summary>
    ''' Stores a fresh State in _currentState, then resets, sets and applies the state permissions
    ''' of the Main tab and its three buttons.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = Me.GetState

                ' Get the Permission Types of all controls..

                .MainTab.ControlPermissions.ResetState()

                .ExportClientSIMIMEIReportButton.ControlPermissions.ResetState()
                .Main_EditExcelImport_ClientSIMIMEIButton.ControlPermissions.ResetState()
                .Main_EditClientSIMIMEIButton.ControlPermissions.ResetState()


                ' Hides/Shows only (unless Invisible), sets Read-Only and disables according to the State....

                If _currentState.HasNoClientID Then .ExportClientSIMIMEIReportButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                ' The two edit buttons hide on opposite flags. An existing import hides the Excel
                ' import button, no import hides the edit button, and no ClientID hides both plus
                ' the export. Example: with a ClientID, the import flag true and the no-import
                ' flag false, Export and Edit stay visible and Import is hidden.
                If _currentState.HasClientSIMIMEIImport Then .Main_EditExcelImport_ClientSIMIMEIButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                If _currentState.HasNoClientID Then .Main_EditExcelImport_ClientSIMIMEIButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                If _currentState.HasNoClientID Then .Main_EditClientSIMIMEIButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                If _currentState.HasNoClientSIMIMEIImport Then .Main_EditClientSIMIMEIButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

                ' Apply/Refresh Permissions and State chnages...

                .ExportClientSIMIMEIReportButton.ControlPermissions.ApplyPermissionType()
                .Main_EditExcelImport_ClientSIMIMEIButton.ControlPermissions.ApplyPermissionType()
                .Main_EditClientSIMIMEIButton.ControlPermissions.ApplyPermissionType()

                ' The tab is applied after its buttons.
                .MainTab.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub


#End Region

#Region " Screen Save / Cancel "

    ''' <summary>
    ''' Saves only while Save is enabled, which matters because Alt+S calls this directly. Success
    ''' refreshes the whole screen; failure reloads just the grid and shows how many records failed.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Both flags start True, so the grid save runs whenever the permission check passes.
        Dim toSave As Boolean = True
        Dim isSuccessful As Boolean = True

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                If toSave Then
                    If isSuccessful Then isSuccessful = _cfg.DataBinder.Grid_Save()
                    Dim force As Boolean = .Grid.IsPartialSuccess
                    If .Grid.HasError Then
                        ' Example: an ErrorCount of 3 produces "3 record(s) could not be saved..."
                        ' This text is kept on the grid and shown below after the reload.
                        .Grid.SaveErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                ' And on two Booleans gives the same result here as AndAlso.
                If toSave And isSuccessful Then
                    _cfg.Refresh()
                ElseIf toSave Then

                    ' After a failed or partial save, only the grid is reloaded rather than the
                    ' whole screen, and the stored message is shown if errors remain.
                    _cfg.DataBinder.Refresh_Grid()

                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                    End If

                End If

            End If

        End With

    End Sub


    ''' <summary>
    ''' Cancel discards unsaved edits by refreshing the whole screen and asks for no confirmation.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields
            _cfg.Refresh()
        End With

    End Sub


#End Region

    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim fields = _cfg.Fields

        ' Leaving the grid with a new, unfinished row that is itself invalid drops that row,
        ' so it cannot keep Save disabled.
        If fields.Grid.CurrentRow IsNot Nothing AndAlso fields.Grid.CurrentRow.IsNewRow AndAlso Not Me.Grid_RowIsValid(fields.Grid.CurrentRow) Then
            fields.Grid.DeleteCurrentRow()
        End If

        fields = Nothing

    End Sub

End Class
End Namespace
