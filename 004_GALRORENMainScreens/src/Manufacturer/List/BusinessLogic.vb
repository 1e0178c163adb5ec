' Handles the Manufacturers list screen: its keyboard shortcuts, loading the grid, and deciding
' what counts as a valid row and whether Save and Cancel are enabled. Grid events reach these
' handlers through Controller, and the handlers use the shared Configuration to get at Fields and
' DataBinder. Each edit or delete goes through Grid_GridChanged, which refreshes the row's
' validity flag and then calls Grid_RefreshControlPermissions. That method stores the last dirty
' state in _isDirty and switches the main form into or out of modal mode only when that state
' changes. Save and Cancel both end in Configuration.Refresh, which reloads the grid.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework

Namespace Manufacturer.List

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The dirty state last applied to the main form, so the modal, menu and other-window
        ''' settings are changed only when it flips.
        ''' </summary>
        Private _isDirty As Boolean

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F12 and F11 only move focus to the Save or Cancel button. Alt+S and Alt+C also run the
        ''' click handler directly, but only when that button is currently Enabled and the Grid tab
        ''' is selected.
        ''' </summary>
        Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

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
                ' A failure here flags the screen for abort, and the Finally block then reports it
                ' as a critical error on the main form.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region " Grid "

        ''' <summary>
        ''' Initialises the grid once. It reloads the data only when the screen is not yet
        ''' initialised, the grid has unsaved edits, or the cached grid data is no longer valid,
        ''' then enables the grid through its dependency permission.
        ''' </summary>
        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub

        Sub Grid_GridChanged(sender As Object, row As GridRow)

            If row IsNot Nothing Then
                ' The row's validity is stored in a hidden column so that Grid_IsValid can scan
                ' every row without re-checking each one.
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If

            Grid_RefreshControlPermissions(UserInteractionType.Change, _cfg.Fields.Grid.Name)

        End Sub

        ''' <summary>
        ''' Loads the client list into the combo only for rows with no ManufacturerID, meaning rows
        ''' not yet saved. Existing rows keep their current editor binding. A failed cache lookup
        ''' throws ScreenDataException.
        ''' </summary>
        Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

            With _cfg.Fields

                If column.ColumnName = Fields.Grid_Columns.ManufacturerClientID.ColumnName AndAlso row.Value(Fields.Grid_Columns.ManufacturerID) Is Nothing Then
                    ' lookups for new rows only
                    Dim cacheItem As CacheItem = APSV.DataLayer.Client_SimpleList.Get
                    If Not cacheItem.Success Then
                        Throw New ScreenDataException(cacheItem, False, False)
                    End If
                    .Grid.RebindCombo(cacheItem.Data)
                End If

            End With

        End Sub

        ''' <summary>
        ''' The row argument is not used; the delete button always acts on the grid's current row.
        ''' </summary>
        Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_DELETEBUTTON"

                        ' A row that was not added but has no ManufacturerID has nothing in the
                        ' database to delete, so it is refused.
                        If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Exit Sub
                        End If

                        ' Rows with no ID are removed from the grid outright. Saved rows only have
                        ' their deleted flag toggled, so a second click undoes the delete, and the
                        ' Save path decides what happens to them.
                        If .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerID) Is DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If

                        .Grid.RepaintCurrentRow()

                        .Grid.IsDirty = True
                        ' Re-runs the change handler so the row's validity and the Save/Cancel
                        ' permissions reflect the delete.
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                End Select
            End With

        End Sub

        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

            With _cfg.Fields
                ' Shows the row's stored save error only when the error-button column is clicked
                ' on a row whose error flag is set.
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With

        End Sub

#End Region

        ''' <summary>
        ''' The screen counts as dirty if either the data binder or the grid is dirty. For example,
        ''' if the grid is dirty and one row has no name, Save is disabled but Cancel is enabled,
        ''' and the main form goes modal the first time this state is reached.
        ''' </summary>
        Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                'When the screen becomes dirty, the form is modal, the other windows must become non-modal.
                Dim isDataBinderDirty As Boolean = _cfg.DataBinder.IsDirty
                If _cfg.Fields.Grid.IsDirty Then isDataBinderDirty = True

                'The screen could be hardcoded to save the whole screen, That is the DATABUNDER and the GRID.
                'However I've hardcoded ca SINGLE ROW saving only.
                Dim isValid As Boolean = True
                If Not Grid_IsValid() Then
                    isValid = False
                End If

                If isDataBinderDirty <> _isDirty Then
                    _isDirty = isDataBinderDirty
                    App.MainForm.IsModal = isDataBinderDirty

                    Dim permissionType As PermissionType
                    ' While there are unsaved edits, other windows and both menus become read-only
                    ' so the user cannot navigate away.
                    If isDataBinderDirty Then permissionType = PermissionType.ReadOnly Else permissionType = PermissionType.Enabled
                    App.MainForm.SetNonActiveWindows(permissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType
                End If

                'Save
                If isDataBinderDirty AndAlso isValid Then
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

                ' Pushes the Save and Cancel permission changes through to the grid.
                .Grid.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' A disabled grid, or a grid with no data, is treated as valid. Otherwise any row whose
        ''' stored validity flag is False makes the grid invalid.
        ''' </summary>
        Function Grid_IsValid() As Boolean

            With _cfg.Fields

                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
                    Return True
                End If

                Dim invalidRowPresent As Boolean = Aggregate row In .Grid.Data
                                                   Into Any(Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                ' When no row is flagged invalid but the grid is dirty, the result depends on the
                ' row returned by CurrentRow(True), whose flag may not be updated yet.
                If Not invalidRowPresent AndAlso .Grid.IsDirty Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                End If

                Return Not invalidRowPresent

            End With

        End Function

        ''' <summary>
        ''' A missing row is invalid, and a row marked deleted is valid whatever it contains.
        ''' Otherwise the only required value is ManufacturerName, so a non-deleted row with no name
        ''' blocks Save.
        ''' </summary>
        Function Grid_RowIsValid(row As GridRow) As Boolean

            With _cfg.Fields

                If row Is Nothing Then
                    Return False
                ElseIf CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
                    Return True
                ElseIf row.ValidationValue(Fields.Grid_Columns.ManufacturerName) Is Nothing Then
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
                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If formNotValidation Then

                        If savedSuccessfully Then
                            ' DataBinder.Grid_Save returns whether the save succeeded. Per-row
                            ' failures show up afterwards through the grid's HasError and
                            ' ErrorCount.
                            savedSuccessfully = _cfg.DataBinder.Grid_Save()
                        End If

                        Dim isPartialSuccess As Boolean = .Grid.IsPartialSuccess

                        If .Grid.HasError Then
                            ' For example, an ErrorCount of 3 produces "3 record(s) could not be
                            ' saved…", which is shown after the grid reloads.
                            .Grid.SaveErrorMessage = $"{ .Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If formNotValidation And savedSuccessfully Then
                        ' After a successful save, the full screen refresh reloads the grid and
                        ' recomputes permissions. After a failure, only the grid is reloaded and
                        ' the error message is shown.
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

        ''' <summary>
        ''' Throws away unsaved edits by refreshing the screen. Refresh reloads the grid because it
        ''' is dirty, then recomputes permissions.
        ''' </summary>
        Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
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
