' Reacts to the keys, grid events, filter and add buttons of the debit and credit line type list,
' working on the Fields and DataBinder reached through the configuration. Grid edits flow through
' Grid_GridChanged, which stamps each changed row's validity flag and then recalculates Save,
' Cancel and the main form's modal state. Save writes through the DataBinder. It then either
' refreshes the whole screen or reloads only the grid and shows the error count. Filter changes
' drop the Grid_DATA cache so the next refresh reloads. The editor dialog handles adding and
' editing, and the screen refreshes after any result that is not a cancel.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework

Namespace DebitCreditInvoiceLineType.List

    ''' <summary>
    ''' Event handlers for the Debit & Credit Line Types screen: the invoice type filter, add and
    ''' edit through the editor, delete and sort order in the grid. It keeps the main form's modal
    ''' lock in step with whether there are unsaved changes. Written after Manufacturer.List's
    ''' business logic, with the filter, add and edit handlers of FailureCategory.List.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the dirty state last pushed to the main form, so modal locking and menu
        ''' permissions change only when that state flips.
        ''' </summary>
        Private _isDirty As Boolean

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    ' F12 and F11 only move focus to Save or Cancel. Alt+S and Alt+C also run the
                    ' click handler, but only while that button is Enabled and the Grid tab is
                    ' selected.
                    If e.KeyCode = Keys.F12 Then
                        ' Save F12
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Save Alt+S
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        ' Cancel F11
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Cancel Alt+C
                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region " Grid "

        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' The grid is initialised once, on its first refresh.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' Data is reloaded when the screen is not yet initialised, when the grid has unsaved
            ' edits, or when the Grid_DATA cache is missing or expired; otherwise the current rows
            ' stay.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub

        Sub Grid_GridChanged(sender As Object, row As GridRow)

            If row IsNot Nothing Then
                ' The validity flag is stored on the row, so Grid_IsValid can scan all rows
                ' without checking each one again.
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If

            Grid_RefreshControlPermissions(UserInteractionType.Change, _cfg.Fields.Grid.Name)

        End Sub

        Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_DELETEBUTTON"

                        ' A row that was not added in this session and has no ID cannot be
                        ' deleted.
                        If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Exit Sub
                        End If

                        ' A row without an ID (Nothing or DBNull) is removed outright. A saved row
                        ' only has its deleted flag toggled, so a second click undoes it and Save
                        ' carries out the deletion.
                        If .Grid.CurrentRow.Value(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID) Is DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If

                        .Grid.RepaintCurrentRow()

                        ' The grid is marked dirty before Grid_GridChanged, so the permission
                        ' refresh enables Save and Cancel and locks the main form.
                        .Grid.IsDirty = True
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                    Case "GRID_EDITDEBITCREDITINVOICELINETYPEBUTTON"
                        ' Rows without an ID do not open the editor.
                        If row.Value(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID) IsNot Nothing Then
                            Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.DebitCreditInvoiceLineTypeID = row.Value(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID)})
                            ' The list refreshes after any result that is not a cancel, and also
                            ' after a cancel that reported a row-version validation.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If

                    Case "COLUMN_SORTORDERUPBUTTON"
                        Grid_MoveCurrentRow(-1)

                    Case "COLUMN_SORTORDERDOWNBUTTON"
                        Grid_MoveCurrentRow(1)

                End Select
            End With

        End Sub

        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

            With _cfg.Fields
                ' Only a click on the error button column of a row whose error flag is set shows
                ' anything; an empty error text gets a fixed fallback message.
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With

        End Sub

        ''' <summary>
        ''' Swaps the sort order of the current row with the row above (-1) or below (1), marks
        ''' both changed and shows the rows again in sort order; Save writes the new orders.
        ''' </summary>
        Private Sub Grid_MoveCurrentRow(direction As Integer)

            With _cfg.Fields
                Dim current As GridRow = .Grid.CurrentRow
                If current Is Nothing OrElse current.DataRow Is Nothing Then Exit Sub

                Dim sortColumn As String = Fields.Grid_Columns.SortOrder.ColumnName
                ' Rows are ranked by sort order, with a missing value ranked as 0, and rows marked
                ' Deleted are left out. Example: orders 1, 2 and 3, with the current row at 2
                ' moving up (-1), give index 1 and other 0; the values swap, so the current row
                ' holds 1 and the former first row holds 2.
                Dim rows As List(Of DataRow) = (From r In .Grid.Data.AsEnumerable Where r.RowState <> DataRowState.Deleted Order By r.Field(Of Integer?)(sortColumn).GetValueOrDefault Select r).ToList
                Dim index As Integer = rows.IndexOf(current.DataRow)
                Dim other As Integer = index + direction
                ' Nothing happens at the ends, such as moving the first row up or the last row
                ' down, or when the current row is not found in the list.
                If index < 0 OrElse other < 0 OrElse other >= rows.Count Then Exit Sub

                Dim sortOrder As Object = rows(index)(sortColumn)
                rows(index)(sortColumn) = rows(other)(sortColumn)
                rows(other)(sortColumn) = sortOrder
                rows(index)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True
                rows(other)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True

                ' The data is shown again sorted by sort order, and the current row's ID is passed
                ' along with it.
                Dim view As New DataView(.Grid.Data) With {.Sort = sortColumn}
                .Grid.RefreshGrid(view.ToTable, current.Value(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID))
                .Grid.IsDirty = True
                Grid_GridChanged(.Grid, .Grid.CurrentRow)
            End With

        End Sub

        ''' <summary>
        ''' AndAlso binds tighter than OrElse: Enabled always opens the editor, while ReadOnly opens
        ''' it only when the button is not a data action and not modal.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            ' Double-click opens the editor when the edit button could be used.
            If Fields.Grid_Columns.EditDebitCreditInvoiceLineTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
             Fields.Grid_Columns.EditDebitCreditInvoiceLineTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditDebitCreditInvoiceLineTypeButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditDebitCreditInvoiceLineTypeButton.ControlPermissions.IsModal Then
                Grid_ButtonClick(sender, "GRID_EDITDEBITCREDITINVOICELINETYPEBUTTON", row)
            End If
        End Sub

#End Region

#Region " Add, Filters "

        Sub ADDDEBITCREDITINVOICELINETYPEBUTTON_Click(sender As Object, e As EventArgs)
            ' The new line type takes the invoice type chosen in the filter.
            Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.InvoiceTypeID = _cfg.Fields.InvoiceTypeIDFilterComboBox.SelectedValue})
            ' After a cancel that still reported a row-version validation, both branches run: the
            ' list refreshes and focus returns to the first filter.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If
            If result.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If
        End Sub

        Sub FilterButton_Click(sender As Object, e As EventArgs)
            ' The cache is dropped so the grid reloads with the current filter.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End Sub

        Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            ' Clearing resets the spawn parameters and the invoice type filter and drops the
            ' cache, so nothing cached from the filtered view is reused.
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            _cfg.Fields.InvoiceTypeIDFilterComboBox.SelectedValue = Nothing
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End Sub

        Sub InvoiceTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The Filter button is enabled only while the DataBinder reports the filters
                    ' as valid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' The cache is dropped on every change, even before the screen is initialised,
                    ' while the results are hidden only once it is initialised.
                    Grid_DATA.CacheItem = Nothing

                    ' A changed filter hides the results until Filter is clicked again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' After the panel collapses, focus moves to the next tab stop after the first control
            ' of the content panel.
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)
        End Sub

        Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

#End Region

        Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                'When the screen becomes dirty, the form is modal, the other windows must become non-modal.
                Dim isDataBinderDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Either unsaved bound fields or a dirty grid counts as dirty.
                If _cfg.Fields.Grid.IsDirty Then isDataBinderDirty = True

                'The screen could be hardcoded to save the whole screen, That is the DATABUNDER and the GRID.
                'However I've hardcoded ca SINGLE ROW saving only.
                Dim isValid As Boolean = True
                If Not Grid_IsValid() Then
                    isValid = False
                End If

                ' Modal state, inactive windows and both menus are switched only when the dirty
                ' state differs from the last one applied: dirty makes them ReadOnly, and clean
                ' makes them Enabled again.
                If isDataBinderDirty <> _isDirty Then
                    _isDirty = isDataBinderDirty
                    App.MainForm.IsModal = isDataBinderDirty

                    Dim permissionType As PermissionType
                    If isDataBinderDirty Then permissionType = PermissionType.ReadOnly Else permissionType = PermissionType.Enabled
                    App.MainForm.SetNonActiveWindows(permissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType
                End If

                'Save
                If isDataBinderDirty AndAlso isValid Then
                    ' Save needs the grid to be both dirty and valid; Cancel, below, needs only
                    ' dirty.
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Cancel
                If isDataBinderDirty Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                .Grid.ApplyPermissionType()

            End With

        End Sub

        Function Grid_IsValid() As Boolean

            With _cfg.Fields

                ' A disabled grid, or one with no data, is treated as valid.
                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
                    Return True
                End If

                ' Any row whose stored validity flag is False makes the grid invalid.
                Dim invalidRowPresent As Boolean = Aggregate row In .Grid.Data
                                                   Into Any(Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                ' When no row is flagged invalid, a dirty grid still needs its current row to pass
                ' Grid_RowIsValid.
                If Not invalidRowPresent AndAlso .Grid.IsDirty Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                End If

                Return Not invalidRowPresent

            End With

        End Function

        Function Grid_RowIsValid(row As GridRow) As Boolean

            With _cfg.Fields

                ' A missing row is invalid, a row marked deleted is always valid whatever its
                ' contents, and any other row needs a line type name.
                If row Is Nothing Then
                    Return False
                ElseIf CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
                    Return True
                ElseIf row.ValidationValue(Fields.Grid_Columns.LineTypeName) Is Nothing Then
                    Return False
                Else
                    Return True
                End If

            End With

        End Function

        Sub GridSaveButton_Click(sender As Object, e As EventArgs)

            Dim formNotValidation As Boolean = True
            Dim savedSuccessfully As Boolean = True

            With _cfg.Fields
                ' Does nothing unless Save is currently Enabled, which Alt+S also checks before
                ' calling here.
                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If formNotValidation Then

                        If savedSuccessfully Then
                            ' The result of Grid_Save decides what happens below. Success
                            ' refreshes the whole screen. Failure reloads only the grid through
                            ' the DataBinder and shows the stored error message if the grid has
                            ' errors.
                            savedSuccessfully = _cfg.DataBinder.Grid_Save()
                        End If

                        Dim isPartialSuccess As Boolean = .Grid.IsPartialSuccess

                        If .Grid.HasError Then
                            ' Example: with 3 failed rows the message begins "3 record(s) could
                            ' not be saved"; with no errors the message is cleared.
                            .Grid.SaveErrorMessage = $"{ .Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If formNotValidation And savedSuccessfully Then
                        _cfg.Refresh()
                    ElseIf formNotValidation Then
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    End If

                End If

            End With

        End Sub

        Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                ' Cancel writes nothing here; it relies on the configuration's Refresh to bring
                ' the screen back.
                _cfg.Refresh()
            End With

        End Sub

        Friend Sub Grid_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Leaving the grid removes the current row only if it is the new row and that row
                ' is invalid, so it cannot hold Save disabled.
                If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow) Then
                    .Grid.DeleteCurrentRow()
                End If

            End With

        End Sub

    End Class

End Namespace
