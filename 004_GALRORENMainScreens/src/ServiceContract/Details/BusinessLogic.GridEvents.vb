' Handles grid events on the service contract details screen. The tab handlers lazily initialise
' the item and file grids and reload their data only when needed. The two RefreshState methods
' reset and re-apply column permissions from the current State. The per-grid handlers recompute
' row validity, fill defaults into new rows, run delete, edit and sort buttons, and show row
' errors. Every delete button ends by marking its grid dirty and passing the current row to that
' grid's GridChanged handler. The permission methods send any exception to _cfg.SetAbortAndClose
' and raise a critical screen error in Finally when the abort flag is set.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Entities
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Namespace ServiceContract.Details
Partial Public Class BusinessLogic


#Region "Grids Refresh - tabs"

    ''' <summary>
    ''' Runs when the service contract item tab needs refreshing, and only while its filters are
    ''' valid. It then initialises the grid if needed, refreshes the grid's column permissions and
    ''' reloads the grid if needed. If the filters are invalid, the grid is emptied and disabled
    ''' instead.
    ''' </summary>
    Public Sub RefreshGrids_ServiceContractItemTab(ByVal sender As Object, ByVal e As System.EventArgs)

        ' While a tab-filter refresh is running or the tally still holds filter events, this call
        ' changes neither the grid's data nor its permissions.
        If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub

        If _cfg.DataBinder.ServiceContractItemTabFilters_IsValid Then

            ' Initialisation is done lazily on the first visit to the tab, before the permission
            ' refresh and the data reload that both act on the grid.
            If Not _cfg.Fields.ServiceContractItemGrid.IsInitialised Then _cfg.Fields.ServiceContractItemGrid.Initialise()

            _cfg.BusinessLogic.RefreshState_ServiceContractItemGrid()

            ' Data is reloaded only when the screen is not yet initialised, the grid holds edits,
            ' or the cached grid data is no longer valid. For example, on an initialised screen
            ' with a clean grid and valid data, the current rows and permission stay as they are.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ServiceContractItemGrid.IsDirty OrElse Not ServiceContractItemGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_ServiceContractItemGrid()
                ' The dependency permission is set to Read only after a reload; when no reload
                ' happens it keeps its previous value.
                _cfg.Fields.ServiceContractItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Read
            End If

        Else
            ' Clearing the grid keeps rows loaded under an earlier, valid filter from staying
            ' visible once the filter becomes invalid.
            _cfg.Fields.ServiceContractItemGrid.Clear()
            _cfg.Fields.ServiceContractItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
        End If

    End Sub

    ''' <summary>
    ''' Follows the same reload rule as the item tab, but with no filter or in-progress checks and
    ''' no permission-state refresh. A dirty file grid, as left by its delete button, is therefore
    ''' re-read on the next visit.
    ''' </summary>
    Public Sub RefreshGrids_ServiceContractFileTab(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not _cfg.Fields.ServiceContractFileGrid.IsInitialised Then _cfg.Fields.ServiceContractFileGrid.Initialise()
        If Not _cfg.IsInitialised OrElse _cfg.Fields.ServiceContractFileGrid.IsDirty OrElse Not ServiceContractFileGrid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_ServiceContractFileGrid()
            _cfg.Fields.ServiceContractFileGrid.ControlPermissions.DependencyPermissionType = PermissionType.Read
        End If

    End Sub

#End Region

#Region "Grid Permissions"


    ''' <summary>
    ''' Recomputes the state-driven permissions of the service item grid's delete and sort buttons.
    ''' Each column is reset first and then given an override only when a condition holds, so an
    ''' override from an earlier call does not linger. ApplyPermissionType is then called on each
    ''' column.
    ''' </summary>
    Public Sub RefreshState_ServiceItemGrid()

        Try
            With _cfg.Fields

                Dim state As State = GetState()

                ' The grid's own state permission is reset before its current permission type is
                ' read for the sort buttons below.
                .ServiceItemGrid.ControlPermissions.ResetState()
                Fields.ServiceItemGrid_Columns.DeleteButton.ControlPermissions.ResetState()

                ' Once the record is confirmed, rows can no longer be deleted from this grid.
                ' Otherwise the delete button keeps whatever the reset left.
                If state.IsConfirmed Then
                    Fields.ServiceItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                ' Apply is called on both paths, so a delete button disabled on an earlier call
                ' becomes usable again once the state is no longer confirmed.
                Fields.ServiceItemGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()

                Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ResetState()
                Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ResetState()
                ' The sort buttons are disabled exactly when the grid's current permission type is
                ' Modify. For Read, or any other type, they keep their reset state.
                If .ServiceItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
                    Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ApplyPermissionType()
                Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As Common.Structures.ScreenDataException
            ' Both catch arms do the same thing: the error is recorded on the screen configuration
            ' rather than passed up to the caller.
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The abort flag is checked in Finally, so a flag set earlier, as well as one set by
            ' the catches here, leads to the critical-error handling.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


    ''' <summary>
    ''' Disables the RemovedText column while the service contract item active filter is on, and
    ''' otherwise leaves it in its reset state. The item tab refresh calls it before any data
    ''' reload.
    ''' </summary>
    Public Sub RefreshState_ServiceContractItemGrid()

        Try
            With _cfg.Fields

                Dim state As State = GetState()

                .ServiceContractItemGrid.ControlPermissions.ResetState()

                Fields.ServiceContractItemGrid_Columns.RemovedText.ControlPermissions.ResetState()
                ' For example, with the active filter on the column is set to Disabled; when the
                ' filter is later turned off, the reset above clears that override before Apply.
                If state.ServiceContractItem_IsActiveFilter Then Fields.ServiceContractItemGrid_Columns.RemovedText.ControlPermissions.StatePermissionType = PermissionType.Disabled
                Fields.ServiceContractItemGrid_Columns.RemovedText.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region "Grid Events"

#Region "GridChanged"

    ''' <summary>
    ''' Writes the row's freshly computed validity into COLUMN_ISVALID, then refreshes the screen's
    ''' control permissions, tagged as a grid change from this grid. The delete buttons call this
    ''' with CurrentRow right after a row may have been removed. With a Nothing row, neither the
    ''' flag nor the permissions are updated.
    ''' </summary>
    Public Sub ServiceContractModelGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        If row Is Nothing Then Exit Sub
        row.Value(Fields.ServiceContractModelGrid_Columns.COLUMN_ISVALID) = ServiceContractModelGrid_RowIsValid(row)
        ServiceContractModel_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.ServiceContractModelGrid.Name)
    End Sub


    ''' <summary>
    ''' Same sequence for the model group grid: the validity flag first, then a permission refresh
    ''' named after this grid.
    ''' </summary>
    Public Sub ModelGroupGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        If row Is Nothing Then Exit Sub
        row.Value(Fields.ModelGroupGrid_Columns.COLUMN_ISVALID) = ModelGroupGrid_RowIsValid(row)
        ModelGroup_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.ModelGroupGrid.Name)
    End Sub


    ''' <summary>
    ''' Same sequence for the model group item grid. Its validity is recomputed before permissions,
    ''' so the refresh sees the updated flag.
    ''' </summary>
    Public Sub ModelGroupItemGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        If row Is Nothing Then Exit Sub
        row.Value(Fields.ModelGroupItemGrid_Columns.COLUMN_ISVALID) = ModelGroupItemGrid_RowIsValid(row)
        ModelGroupItem_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.ModelGroupItemGrid.Name)
    End Sub


    ''' <summary>
    ''' Same sequence for the service item grid. Its ButtonClick handler also calls it after
    ''' sorting, passing the clicked row.
    ''' </summary>
    Public Sub ServiceItemGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        If row Is Nothing Then Exit Sub
        row.Value(Fields.ServiceItemGrid_Columns.COLUMN_ISVALID) = ServiceItemGrid_RowIsValid(row)
        ServiceItem_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.ServiceItemGrid.Name)
    End Sub


    ''' <summary>
    ''' Same sequence for the service contract file grid, reached after edits and after its delete
    ''' button.
    ''' </summary>
    Public Sub ServiceContractFileGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        If row Is Nothing Then Exit Sub
        row.Value(Fields.ServiceContractFileGrid_Columns.COLUMN_ISVALID) = ServiceContractFileGrid_RowIsValid(row)
        ServiceContractFile_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.ServiceContractFileGrid.Name)
    End Sub


#End Region

#Region "CellEditorInitialised"


    ''' <summary>
    ''' Prepares a cell editor in the service contract model grid. New rows (no
    ''' ServiceContractModelID) get the screen's service contract when none is set. Opening the
    ''' AssetModelID editor on a new row rebinds its combo to the asset models for the screen's
    ''' asset type.
    ''' </summary>
    Public Sub ServiceContractModelGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields
            ' For example, a new row with both IDs Nothing receives the screen's
            ' ServiceContractID. A row that already carries a ServiceContractID keeps it.
            If row.Value(Fields.ServiceContractModelGrid_Columns.ServiceContractModelID) Is Nothing AndAlso row.Value(Fields.ServiceContractModelGrid_Columns.ServiceContractID) Is Nothing Then row.Value(Fields.ServiceContractModelGrid_Columns.ServiceContractID) = .ServiceContractID


            If column.ColumnName = Fields.ServiceContractModelGrid_Columns.AssetModelID.ColumnName AndAlso row.Value(Fields.ServiceContractModelGrid_Columns.ServiceContractModelID) Is Nothing Then
                Dim ci As CacheItem = Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(assetTypeID:=.AssetTypeID)
                ' A failed lookup is raised as a ScreenDataException and is not caught here.
                ' Existing rows never reach the lookup, so their combo is left as already bound.
                If ci.Success = False Then Throw New ScreenDataException(ci)
                .ServiceContractModelGrid.RebindCombo(ci.Data)
            End If
        End With
    End Sub


    ''' <summary>
    ''' Fills defaults into a new model group row (no ModelGroupID) from the screen: asset type,
    ''' client, service contract and the IsServiceContractModelGroup filter value. Each column is
    ''' set only while it is still Nothing, so values already entered survive later editor openings.
    ''' </summary>
    Public Sub ModelGroupGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields
            If row.Value(Fields.ModelGroupGrid_Columns.ModelGroupID) Is Nothing AndAlso row.Value(Fields.ModelGroupGrid_Columns.AssetTypeID) Is Nothing Then row.Value(Fields.ModelGroupGrid_Columns.AssetTypeID) = .AssetTypeID
            If row.Value(Fields.ModelGroupGrid_Columns.ModelGroupID) Is Nothing AndAlso row.Value(Fields.ModelGroupGrid_Columns.ClientID) Is Nothing Then row.Value(Fields.ModelGroupGrid_Columns.ClientID) = .ClientID
            If row.Value(Fields.ModelGroupGrid_Columns.ModelGroupID) Is Nothing AndAlso row.Value(Fields.ModelGroupGrid_Columns.ServiceContractID) Is Nothing Then row.Value(Fields.ModelGroupGrid_Columns.ServiceContractID) = .ServiceContractID
            ' The flag is copied from the screen's current filter, so new rows match whichever
            ' model group kind the grid is being filtered to.
            If row.Value(Fields.ModelGroupGrid_Columns.ModelGroupID) Is Nothing AndAlso row.Value(Fields.ModelGroupGrid_Columns.IsServiceContractModelGroup) Is Nothing Then row.Value(Fields.ModelGroupGrid_Columns.IsServiceContractModelGroup) = .ModelGroup_IsServiceContractModelGroupFilter

        End With
    End Sub


    ''' <summary>
    ''' Fills defaults into new model group item rows like the model group grid does, then rebinds
    ''' the ModelGroupID combo for the row's client whenever that editor opens.
    ''' </summary>
    Public Sub ModelGroupItemGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields
            If row.Value(Fields.ModelGroupItemGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row.Value(Fields.ModelGroupItemGrid_Columns.ClientID) Is Nothing Then row.Value(Fields.ModelGroupItemGrid_Columns.ClientID) = .ClientID
            If row.Value(Fields.ModelGroupItemGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row.Value(Fields.ModelGroupItemGrid_Columns.ServiceContractID) Is Nothing Then row.Value(Fields.ModelGroupItemGrid_Columns.ServiceContractID) = .ServiceContractID
            If row.Value(Fields.ModelGroupItemGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row.Value(Fields.ModelGroupItemGrid_Columns.IsServiceContractModelGroup) Is Nothing Then row.Value(Fields.ModelGroupItemGrid_Columns.IsServiceContractModelGroup) = .ModelGroupItem_IsServiceContractModelGroupFilter

            ' The defaults above run first, so a new row already has the screen's ClientID when
            ' the combo source is chosen here.
            If column.ColumnName = Fields.ModelGroupItemGrid_Columns.ModelGroupID.ColumnName Then
                If row.Value(Fields.ModelGroupItemGrid_Columns.ClientID) IsNot Nothing Then
                    ' The list holds only active model groups for this service contract and the
                    ' row's client. A failed lookup throws, as in the model grid.
                    Dim ci As CacheItem = Helpers.APSV.DataLayer.ModelGroup.Get(serviceContractID:=.ServiceContractID, clientID:=row.Value(Fields.ModelGroupItemGrid_Columns.ClientID), IsActive:=True)
                    If ci.Success = False Then Throw New ScreenDataException(ci)
                    .ModelGroupItemGrid.RebindCombo(ci.Data)
                Else
                    ' With no client on the row, the combo is rebound to Nothing rather than
                    ' keeping a list built for another row's client.
                    .ModelGroupItemGrid.RebindCombo(Nothing)

                End If
            End If
        End With
    End Sub
#End Region

#Region "ButtonClick"


    ''' <summary>
    ''' The delete button acts on CurrentRow, not the row argument. Rows with no database ID are
    ''' removed from the grid. Saved rows have their COLUMN_ISDELETED flag toggled, so a second
    ''' click restores them.
    ''' </summary>
    Public Sub ServiceContractModelGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case Fields.ServiceContractModelGrid_Columns.DeleteButton.ButtonName

                    'DO not allow a delete if it does not exist on the database
                    If Not .ServiceContractModelGrid.CurrentRow.IsAdded AndAlso .ServiceContractModelGrid.CurrentRow.Value(Fields.ServiceContractModelGrid_Columns.ServiceContractModelID) Is Nothing Then
                        ' Reached for a row that is not flagged as added yet has no ID; the grid
                        ' is left unchanged.
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    ' Either Nothing or DBNull counts as unsaved. For example, a new row with no
                    ' ID is removed, while a row with ID 15 and ISDELETED False becomes True, and
                    ' becomes False again on the next click.
                    If .ServiceContractModelGrid.CurrentRow.Value(Fields.ServiceContractModelGrid_Columns.ServiceContractModelID) Is Nothing OrElse .ServiceContractModelGrid.CurrentRow.Value(Fields.ServiceContractModelGrid_Columns.ServiceContractModelID) Is System.DBNull.Value Then
                        .ServiceContractModelGrid.DeleteCurrentRow()
                    Else
                        .ServiceContractModelGrid.CurrentRow.Value(Fields.ServiceContractModelGrid_Columns.COLUMN_ISDELETED) = Not CBool(.ServiceContractModelGrid.CurrentRow.Value(Fields.ServiceContractModelGrid_Columns.COLUMN_ISDELETED))
                    End If
                    ' The repaint shows the new deleted state. The dirty flag and the GridChanged
                    ' call then update row validity and screen permissions.
                    .ServiceContractModelGrid.RepaintCurrentRow()
                    .ServiceContractModelGrid.IsDirty = True
                    ServiceContractModelGrid_GridChanged(.ServiceContractModelGrid, .ServiceContractModelGrid.CurrentRow)

            End Select
        End With
    End Sub


    ''' <summary>
    ''' Same delete logic as the service contract model grid, keyed on ModelGroupID.
    ''' </summary>
    Public Sub ModelGroupGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case Fields.ModelGroupGrid_Columns.DeleteButton.ButtonName

                    'DO not allow a delete if it does not exist on the database
                    If Not .ModelGroupGrid.CurrentRow.IsAdded AndAlso .ModelGroupGrid.CurrentRow.Value(Fields.ModelGroupGrid_Columns.ModelGroupID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    If .ModelGroupGrid.CurrentRow.Value(Fields.ModelGroupGrid_Columns.ModelGroupID) Is Nothing OrElse .ModelGroupGrid.CurrentRow.Value(Fields.ModelGroupGrid_Columns.ModelGroupID) Is System.DBNull.Value Then
                        .ModelGroupGrid.DeleteCurrentRow()
                    Else
                        .ModelGroupGrid.CurrentRow.Value(Fields.ModelGroupGrid_Columns.COLUMN_ISDELETED) = Not CBool(.ModelGroupGrid.CurrentRow.Value(Fields.ModelGroupGrid_Columns.COLUMN_ISDELETED))
                    End If
                    .ModelGroupGrid.RepaintCurrentRow()
                    .ModelGroupGrid.IsDirty = True
                    ModelGroupGrid_GridChanged(.ModelGroupGrid, .ModelGroupGrid.CurrentRow)

            End Select
        End With
    End Sub


    ''' <summary>
    ''' Same delete logic, keyed on ModelGroupItemID and ending in the model group item GridChanged
    ''' handler.
    ''' </summary>
    Public Sub ModelGroupItemGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case Fields.ModelGroupItemGrid_Columns.DeleteButton.ButtonName

                    'DO not allow a delete if it does not exist on the database
                    If Not .ModelGroupItemGrid.CurrentRow.IsAdded AndAlso .ModelGroupItemGrid.CurrentRow.Value(Fields.ModelGroupItemGrid_Columns.ModelGroupItemID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    If .ModelGroupItemGrid.CurrentRow.Value(Fields.ModelGroupItemGrid_Columns.ModelGroupItemID) Is Nothing OrElse .ModelGroupItemGrid.CurrentRow.Value(Fields.ModelGroupItemGrid_Columns.ModelGroupItemID) Is System.DBNull.Value Then
                        .ModelGroupItemGrid.DeleteCurrentRow()
                    Else
                        .ModelGroupItemGrid.CurrentRow.Value(Fields.ModelGroupItemGrid_Columns.COLUMN_ISDELETED) = Not CBool(.ModelGroupItemGrid.CurrentRow.Value(Fields.ModelGroupItemGrid_Columns.COLUMN_ISDELETED))
                    End If
                    .ModelGroupItemGrid.RepaintCurrentRow()
                    .ModelGroupItemGrid.IsDirty = True
                    ModelGroupItemGrid_GridChanged(.ModelGroupItemGrid, .ModelGroupItemGrid.CurrentRow)

            End Select
        End With
    End Sub


    ''' <summary>
    ''' Routes service item grid buttons: editors opened as dialogs, delete, and sort. The editor
    ''' buttons skip rows with no ServiceItemID, so unsaved rows cannot open an editor.
    ''' </summary>
    Public Sub ServiceItemGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case Fields.ServiceItemGrid_Columns.AddServiceItemFailureCategoryButton.ButtonName
                    If row.Value(Fields.ServiceItemGrid_Columns.ServiceItemID) Is Nothing Then Exit Sub
                    Dim rslt As ScreenResult = MainForm.OpenDialog(GetType(ServiceItemFailureCategory.Editor.Configuration), New ServiceItemFailureCategory.Editor.SpawnParameters() With {.ServiceItemID = row.Value(Fields.ServiceItemGrid_Columns.ServiceItemID)})
                    ' The whole screen is refreshed unless the dialog was cancelled with no row
                    ' version validation. For example, OK gives a refresh, plain Cancel none, and
                    ' Cancel with HasRowVersionValidation a refresh.
                    If rslt.Result <> System.Windows.Forms.DialogResult.Cancel OrElse rslt.HasRowVersionValidation Then _cfg.Refresh()

                Case Fields.ServiceItemGrid_Columns.EditServiceItemButton.ButtonName
                    If row.Value(Fields.ServiceItemGrid_Columns.ServiceItemID) Is Nothing Then Exit Sub
                    Dim rslt As ScreenResult = MainForm.OpenDialog(GetType(ServiceItem.Editor.Configuration), New ServiceItem.Editor.SpawnParameters() With {.ServiceItemID = row.Value(Fields.ServiceItemGrid_Columns.ServiceItemID)})
                    If rslt.Result <> System.Windows.Forms.DialogResult.Cancel OrElse rslt.HasRowVersionValidation Then _cfg.Refresh()

                ' Same delete logic as the other grids, keyed on ServiceItemID.
                Case Fields.ServiceItemGrid_Columns.DeleteButton.ButtonName

                    'DO not allow a delete if it does not exist on the database
                    If Not .ServiceItemGrid.CurrentRow.IsAdded AndAlso .ServiceItemGrid.CurrentRow.Value(Fields.ServiceItemGrid_Columns.ServiceItemID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    If .ServiceItemGrid.CurrentRow.Value(Fields.ServiceItemGrid_Columns.ServiceItemID) Is Nothing OrElse .ServiceItemGrid.CurrentRow.Value(Fields.ServiceItemGrid_Columns.ServiceItemID) Is System.DBNull.Value Then
                        .ServiceItemGrid.DeleteCurrentRow()
                    Else
                        .ServiceItemGrid.CurrentRow.Value(Fields.ServiceItemGrid_Columns.COLUMN_ISDELETED) = Not CBool(.ServiceItemGrid.CurrentRow.Value(Fields.ServiceItemGrid_Columns.COLUMN_ISDELETED))
                    End If
                    .ServiceItemGrid.RepaintCurrentRow()
                    .ServiceItemGrid.IsDirty = True
                    ServiceItemGrid_GridChanged(.ServiceItemGrid, .ServiceItemGrid.CurrentRow)

                ' This button sits on the child band, so the row argument is a child row and the
                ' Child column set is read.
                Case Fields.ServiceItemGrid_Columns.Child.EditServiceItemFailureCategoryButton.ButtonName
                    If row.Value(Fields.ServiceItemGrid_Columns.Child.ServiceItemFailureCategoryID) Is Nothing Then Exit Sub
                    Dim rslt As ScreenResult = MainForm.OpenDialog(GetType(ServiceItemFailureCategory.Editor.Configuration), New ServiceItemFailureCategory.Editor.SpawnParameters() With {.ServiceItemFailureCategoryID = row.Value(Fields.ServiceItemGrid_Columns.Child.ServiceItemFailureCategoryID)})
                    If rslt.Result <> System.Windows.Forms.DialogResult.Cancel OrElse rslt.HasRowVersionValidation Then _cfg.Refresh()

                ' Sort buttons are matched by ColumnName, not ButtonName. After moving the row,
                ' GridChanged runs for the clicked row.
                Case Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ColumnName
                    .ServiceItemGrid.SortUp()
                    ServiceItemGrid_GridChanged(sender, row)

                Case Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ColumnName
                    .ServiceItemGrid.SortDown()
                    ServiceItemGrid_GridChanged(sender, row)

            End Select
        End With
    End Sub


    Public Sub ServiceContractFileGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case Fields.ServiceContractFileGrid_Columns.ExtOpenFileButton.ButtonName
                    ' Opens the file attached to the clicked row through its FileRefID.
                    MainFormHelpers.ViewItem(row.Value(Fields.ServiceContractFileGrid_Columns.FileRefID))

                ' Same delete logic, keyed on ServiceContractFileID. The dirty flag makes the file
                ' tab reload this grid on its next refresh.
                Case Fields.ServiceContractFileGrid_Columns.DeleteButton.ButtonName

                    'DO not allow a delete if it does not exist on the database
                    If Not .ServiceContractFileGrid.CurrentRow.IsAdded AndAlso .ServiceContractFileGrid.CurrentRow.Value(Fields.ServiceContractFileGrid_Columns.ServiceContractFileID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    If .ServiceContractFileGrid.CurrentRow.Value(Fields.ServiceContractFileGrid_Columns.ServiceContractFileID) Is Nothing OrElse .ServiceContractFileGrid.CurrentRow.Value(Fields.ServiceContractFileGrid_Columns.ServiceContractFileID) Is System.DBNull.Value Then
                        .ServiceContractFileGrid.DeleteCurrentRow()
                    Else
                        .ServiceContractFileGrid.CurrentRow.Value(Fields.ServiceContractFileGrid_Columns.COLUMN_ISDELETED) = Not CBool(.ServiceContractFileGrid.CurrentRow.Value(Fields.ServiceContractFileGrid_Columns.COLUMN_ISDELETED))
                    End If
                    .ServiceContractFileGrid.RepaintCurrentRow()
                    .ServiceContractFileGrid.IsDirty = True
                    ServiceContractFileGrid_GridChanged(.ServiceContractFileGrid, .ServiceContractFileGrid.CurrentRow)

            End Select
        End With
    End Sub


#End Region

#Region "RowClick"


    ''' <summary>
    ''' Reacts only to clicks on the error button column, showing the row's stored error text when
    ''' the row's error flag is set.
    ''' </summary>
    Friend Sub ServiceContractModelGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields
            If column.Equals(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORBUTTON) Then
                ' CBool of Nothing gives False, so a row with no error flag value is treated as
                ' having no error.
                If Not CBool(row.Value(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORFLAG)) Then
                    'Cell was clicked, but no error - do nothing
                ElseIf row.Value(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORTEXT)))
                Else
                    ' Reached when the flag is set but the text is empty or Nothing, because
                    ' Visual Basic compares Nothing as equal to an empty string.
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If
        End With

    End Sub


#End Region
#End Region

End Class
End Namespace
