Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enumerations

Namespace Client.Details

    Partial Public Class BusinessLogic

#Region " Grid Logic "

        ''' <summary>
        ''' Runs each time an editor opens on a cell of this grid, not just once per row. A row
        ''' counts as new while ModelGroupItemID is Nothing. Each default below is written only when
        ''' its column is still Nothing, so a value the user has already chosen is never overwritten
        ''' by a later editor opening.
        ''' </summary>
        Public Sub ModelGroupItem_RepatAssetGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

            With Me._cfg.Fields

                '' Set a default value for ClientID for new records
                If (row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ClientID) Is Nothing) Then
                    ' This default must run before the Select Case below, because the ModelGroupID
                    ' filter needs a ClientID. Without it, the first edit of a new row would find
                    ' ClientID missing and show an empty ModelGroupID list.
                    row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ClientID) = .ClientID
                End If

                '' Set a default value for IsNotDefault as whatever the filter checkbox has been set to for new records
                If (row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.IsNotDefault) Is Nothing) Then
                    ' The checkbox is read when an editor first opens on the new row, not when the
                    ' row was added. Ticking or clearing the checkbox afterwards does not change
                    ' rows that already have a value.
                    row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.IsNotDefault) = .ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox.IsChecked
                End If

                '' Set a default value for IsRepatAssetModelGroup as whatever the filter checkbox has been set to for new records
                If (row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.IsRepatAssetModelGroup) Is Nothing) Then
                    ' This filter value is copied as it stands, with no IsChecked read. The same
                    ' rule applies: it is set only while the row is new and the column is still
                    ' Nothing.
                    row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.IsRepatAssetModelGroup) = .ModelGroupItem_RepatAsset_IsRepatAssetModelGroupFilter
                End If

                ' Only the ModelGroupID and AssetModelID editors get a filtered list. Editors for
                ' other columns only receive the new-row defaults above.
                Select Case column.ColumnName
                    Case Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupID.ColumnName
                        '' ModelGroupID options should be filtered to those visible by this ClientID that are of the correct AssetTypeID
                        If (row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetTypeID) IsNot Nothing And row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ClientID) IsNot Nothing) Then
                            ' The list is limited to the active repat model groups for this row's AssetTypeID and
                            ' ClientID. Both values are read from the row, so a row whose asset
                            ' type changes gets a new list the next time this editor opens.
                            Dim result_ModelGroup As CacheItem = APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetTypeID), row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ClientID), False, False, True, True)
                            ' The throw comes before RebindCombo, so a failed lookup does not
                            ' rebind the combo. The ScreenDataException carries the failed
                            ' CacheItem.
                            If (Not result_ModelGroup.Success) Then Throw New ScreenDataException(result_ModelGroup)
                            .ModelGroupItem_RepatAssetGrid.RebindCombo(result_ModelGroup.Data)
                        Else
                            ' If either AssetTypeID or ClientID is missing, the combo is bound to
                            ' Nothing. This way no list from an earlier row stays offered.
                            .ModelGroupItem_RepatAssetGrid.RebindCombo(Nothing)
                        End If

                    Case Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetModelID.ColumnName
                        '' AssetModelID options should be filtered to only those of the correct AssetTypeID
                        If (row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetTypeID) IsNot Nothing) Then
                            ' AssetModelID choices depend only on the row's AssetTypeID. ClientID
                            ' plays no part here, unlike the ModelGroupID list.
                            Dim result_AssetModel As CacheItem = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, row.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetTypeID), True)
                            If (Not result_AssetModel.Success) Then Throw New ScreenDataException(result_AssetModel)
                            .ModelGroupItem_RepatAssetGrid.RebindCombo(result_AssetModel.Data)
                        Else
                            ' If there is no AssetTypeID yet, the combo is cleared rather than
                            ' left with another row's models.
                            .ModelGroupItem_RepatAssetGrid.RebindCombo(Nothing)
                        End If

                End Select

            End With

        End Sub

#End Region

#Region " Button Click Logic "

        Public Sub ContactGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    Case "CONTACTGRID_EDITCONTACTBUTTON"

                        '' Open ContactID into the Details
                        If (row.Value(Fields.ContactGrid_Columns.ContactID) IsNot Nothing) Then
                            ' OpenDialog returns a ScreenResult only after the editor closes, so
                            ' the refresh below sees the outcome of the edit. A row with no
                            ' ContactID opens nothing.
                            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Contact.Editor.Configuration), New Contact.Editor.SpawnParameters With {.ContactID = row.Value(Fields.ContactGrid_Columns.ContactID)})
                            '' Only refresh the ContactGrid if changes were saved in the Contact.Editor screen
                            If (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                                '' Contact table has no row version (Alow_Update_Condition = '') so just need to re-fill the grid
                                Me._cfg.Refresh()
                            End If
                        End If

                End Select

            End With

        End Sub


        Public Sub ClientInvoiceGroupGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' Delete acts on the grid's CurrentRow, not on the row parameter. There are
                    ' three outcomes: a loaded row with no ID is refused, a row with no ID is
                    ' removed from the grid outright, and a row with an ID has its IsDeleted flag
                    ' toggled. Pressing the button again on a flagged row clears the flag.
                    Case "CLIENTINVOICEGROUPGRID_DELETEBUTTON"

                        '' Do not try and delete a row that was never inserted to the database
                        If (Not .ClientInvoiceGroupGrid.CurrentRow.IsAdded AndAlso .ClientInvoiceGroupGrid.CurrentRow.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID) Is Nothing) Then
                            ' This case is a row that was not added in this session but still has
                            ' no ClientInvoiceGroupID. Exit Sub leaves the grid's dirty state and
                            ' change handling untouched.
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        '' A ClientInvoiceGroupID of nothing means it doesn't exist yet, so just delete the row from the grid
                        '' Otherwise, just update our IsDeleted column to toggle our Deleted Flag
                        If (.ClientInvoiceGroupGrid.CurrentRow.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID) Is Nothing OrElse .ClientInvoiceGroupGrid.CurrentRow.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID) Is System.DBNull.Value) Then
                            '' .ClientInvoiceGroupGrid.DeleteCurrentRow will delete the row completely and remove it from the grid completely (not be saved in the database).
                            .ClientInvoiceGroupGrid.DeleteCurrentRow()
                        Else
                            '' We must set the rows to deleted in our IsDeleted column. Nothing will actually be deleted until the business logic object "ClientInvoiceGroup_Delete" method
                            '' is invoked which will delete all rows in the given table for that ID
                            .ClientInvoiceGroupGrid.CurrentRow.Value(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISDELETED) = Not .ClientInvoiceGroupGrid.CurrentRow.Value(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISDELETED)
                        End If
                        ' Repainting runs after both branches, so a removal or a toggled flag
                        ' shows at once.
                        .ClientInvoiceGroupGrid.RepaintCurrentRow()
                        ' The grid is marked dirty in both branches, because a flagged row still
                        ' has to reach the ClientInvoiceGroup_Delete step when the screen saves.
                        .ClientInvoiceGroupGrid.IsDirty = True
                        ' The change handler is called only after the flag and IsDirty are set, so
                        ' it sees the row's new state. It receives the grid's CurrentRow as it
                        ' stands after the delete or toggle.
                        ClientInvoiceGroupGrid_GridChanged(.ClientInvoiceGroupGrid, .ClientInvoiceGroupGrid.CurrentRow)

                    Case "CLIENTINVOICEGROUPGRID_VIEWSALESORDERBUTTON"

                        '' Open ClientInvoiceGroupID into the Sales Order Details
                        If (row.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID) IsNot Nothing) Then
                            ' The sales order list is opened with the group's ID and the row's
                            ' ClientID passed as ConsignmentClientID. Unlike delete, this uses the
                            ' row parameter. Nothing opens while ClientInvoiceGroupID is Nothing.
                            App.MainForm.OpenScreen(GetType(SalesOrder.List.Configuration), New SalesOrder.List.SpawnParameters With {.ClientInvoiceGroupID = row.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID), _
                                                                                                                                      .ConsignmentClientID = row.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientID)}, False)
                        End If

                    Case "CLIENTINVOICEGROUPGRID_VIEWCLIENTINVOICEBUTTON"

                        '' Open ClientInvoiceGroupID into the ClientInvoice Details
                        If (row.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID) IsNot Nothing) Then
                            ' Here the same row ClientID is passed as ClientID, together with the
                            ' group's ID. Nothing opens for a row whose ClientInvoiceGroupID is
                            ' Nothing.
                            App.MainForm.OpenScreen(GetType(ClientInvoice.List.Configuration), New ClientInvoice.List.SpawnParameters With {.ClientID = row.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientID), _
                                                                                                                                            .ClientInvoiceGroupID = row.Value(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID)}, False)
                        End If

                End Select

            End With

        End Sub


        Public Sub ClientAssetModelGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' This follows the same three outcomes as the invoice group delete, keyed on
                    ' ClientAssetModelID and acting on CurrentRow. A second press on a flagged row
                    ' clears the flag.
                    Case "CLIENTASSETMODELGRID_DELETEBUTTON"

                        '' Do not try and delete a row that was never inserted to the database
                        If (Not .ClientAssetModelGrid.CurrentRow.IsAdded AndAlso .ClientAssetModelGrid.CurrentRow.Value(Fields.ClientAssetModelGrid_Columns.ClientAssetModelID) Is Nothing) Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        '' A ClientAssetModelID of nothing means it doesn't exist yet, so just delete the row from the grid
                        '' Otherwise, just update our IsDeleted column to toggle our Deleted Flag
                        If (.ClientAssetModelGrid.CurrentRow.Value(Fields.ClientAssetModelGrid_Columns.ClientAssetModelID) Is Nothing OrElse .ClientAssetModelGrid.CurrentRow.Value(Fields.ClientAssetModelGrid_Columns.ClientAssetModelID) Is System.DBNull.Value) Then
                            '' .ClientAssetModelGrid.DeleteCurrentRow will delete the row completely and remove it from the grid completely (not be saved in the database).
                            .ClientAssetModelGrid.DeleteCurrentRow()
                        Else
                            '' We must set the rows to deleted in our IsDeleted column. Nothing will actually be deleted until the business logic object "ClientAssetModel_Delete" method
                            '' is invoked which will delete all rows in the given table for that ID
                            .ClientAssetModelGrid.CurrentRow.Value(Fields.ClientAssetModelGrid_Columns.COLUMN_ISDELETED) = Not .ClientAssetModelGrid.CurrentRow.Value(Fields.ClientAssetModelGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .ClientAssetModelGrid.RepaintCurrentRow()
                        .ClientAssetModelGrid.IsDirty = True
                        ' Call this only after IsDirty is set, so the change handler sees the
                        ' pending delete state.
                        ClientAssetModelGrid_GridChanged(.ClientAssetModelGrid, .ClientAssetModelGrid.CurrentRow)

                End Select

            End With

        End Sub


        Public Sub ClientBadgeLabelGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' This follows the same three outcomes as the invoice group delete, keyed on
                    ' ClientBadgeLabelID and acting on CurrentRow.
                    Case "CLIENTBADGELABELGRID_DELETEBUTTON"

                        '' Do not try and delete a row that was never inserted to the database
                        If (Not .ClientBadgeLabelGrid.CurrentRow.IsAdded AndAlso .ClientBadgeLabelGrid.CurrentRow.Value(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID) Is Nothing) Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        '' A ClientBadgeLabelID of nothing means it doesn't exist yet, so just delete the row from the grid
                        '' Otherwise, just update our IsDeleted column to toggle our Deleted Flag
                        If (.ClientBadgeLabelGrid.CurrentRow.Value(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID) Is Nothing OrElse .ClientBadgeLabelGrid.CurrentRow.Value(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID) Is System.DBNull.Value) Then
                            '' .ClientBadgeLabelGrid.DeleteCurrentRow will delete the row completely and remove it from the grid completely (not be saved in the database).
                            .ClientBadgeLabelGrid.DeleteCurrentRow()
                        Else
                            '' We must set the rows to deleted in our IsDeleted column. Nothing will actually be deleted until the business logic object "ClientBadgeLabel_Delete" method
                            '' is invoked which will delete all rows in the given table for that ID
                            .ClientBadgeLabelGrid.CurrentRow.Value(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISDELETED) = Not .ClientBadgeLabelGrid.CurrentRow.Value(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .ClientBadgeLabelGrid.RepaintCurrentRow()
                        .ClientBadgeLabelGrid.IsDirty = True
                        ' Call this after the flag and IsDirty are updated, for the same reason as
                        ' the other delete buttons.
                        ClientBadgeLabelGrid_GridChanged(.ClientBadgeLabelGrid, .ClientBadgeLabelGrid.CurrentRow)

                End Select

            End With

        End Sub

        Public Sub ModelGroup_ForeignAssetGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' The key here is ModelGroupID. A row with an ID is only flagged through
                    ' IsDeleted; rows with no ID are removed from the grid and never saved.
                    Case "MODELGROUP_FOREIGNASSETGRID_DELETEBUTTON"

                        '' Do not try and delete a row that was never inserted to the database
                        If (Not .ModelGroup_ForeignAssetGrid.CurrentRow.IsAdded AndAlso .ModelGroup_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID) Is Nothing) Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        '' A ModelGroupID of nothing means it doesn't exist yet, so just delete the row from the grid
                        '' Otherwise, just update our IsDeleted column to toggle our Deleted Flag
                        If (.ModelGroup_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID) Is Nothing OrElse .ModelGroup_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID) Is System.DBNull.Value) Then
                            '' .ModelGroup_ForeignAssetGrid.DeleteCurrentRow will delete the row completely and remove it from the grid completely (not be saved in the database).
                            .ModelGroup_ForeignAssetGrid.DeleteCurrentRow()
                        Else
                            '' We must set the rows to deleted in our IsDeleted column. Nothing will actually be deleted until the business logic object "ModelGroup_ForeignAsset_Delete" method
                            '' is invoked which will delete all rows in the given table for that ID
                            .ModelGroup_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISDELETED) = Not .ModelGroup_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .ModelGroup_ForeignAssetGrid.RepaintCurrentRow()
                        .ModelGroup_ForeignAssetGrid.IsDirty = True
                        ' Call this after the flag and IsDirty are updated, so the handler sees
                        ' the new row state.
                        ModelGroup_ForeignAssetGrid_GridChanged(.ModelGroup_ForeignAssetGrid, .ModelGroup_ForeignAssetGrid.CurrentRow)

                End Select

            End With

        End Sub

        Public Sub ModelGroupItem_ForeignAssetGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' The key here is ModelGroupItemID. The refuse, remove and toggle rules are
                    ' the same as the other delete buttons, and CurrentRow is used rather than the
                    ' row parameter.
                    Case "MODELGROUPITEM_FOREIGNASSETGRID_DELETEBUTTON"

                        '' Do not try and delete a row that was never inserted to the database
                        If (Not .ModelGroupItem_ForeignAssetGrid.CurrentRow.IsAdded AndAlso .ModelGroupItem_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID) Is Nothing) Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        '' A ModelGroupItemID of nothing means it doesn't exist yet, so just delete the row from the grid
                        '' Otherwise, just update our IsDeleted column to toggle our Deleted Flag
                        If (.ModelGroupItem_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID) Is Nothing OrElse .ModelGroupItem_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID) Is System.DBNull.Value) Then
                            '' .ModelGroupItem_ForeignAssetGrid.DeleteCurrentRow will delete the row completely and remove it from the grid completely (not be saved in the database).
                            .ModelGroupItem_ForeignAssetGrid.DeleteCurrentRow()
                        Else
                            '' We must set the rows to deleted in our IsDeleted column. Nothing will actually be deleted until the business logic object "ModelGroupItem_ForeignAsset_Delete" method
                            '' is invoked which will delete all rows in the given table for that ID
                            .ModelGroupItem_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISDELETED) = Not .ModelGroupItem_ForeignAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .ModelGroupItem_ForeignAssetGrid.RepaintCurrentRow()
                        .ModelGroupItem_ForeignAssetGrid.IsDirty = True
                        ModelGroupItem_ForeignAssetGrid_GridChanged(.ModelGroupItem_ForeignAssetGrid, .ModelGroupItem_ForeignAssetGrid.CurrentRow)

                End Select

            End With

        End Sub

        Public Sub ModelGroup_RepatAssetGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' The key here is ModelGroupID. A second press on a flagged row clears
                    ' IsDeleted again.
                    Case "MODELGROUP_REPATASSETGRID_DELETEBUTTON"

                        '' Do not try and delete a row that was never inserted to the database
                        If (Not .ModelGroup_RepatAssetGrid.CurrentRow.IsAdded AndAlso .ModelGroup_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID) Is Nothing) Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        '' A ModelGroupID of nothing means it doesn't exist yet, so just delete the row from the grid
                        '' Otherwise, just update our IsDeleted column to toggle our Deleted Flag
                        If (.ModelGroup_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID) Is Nothing OrElse .ModelGroup_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID) Is System.DBNull.Value) Then
                            '' .ModelGroup_RepatAssetGrid.DeleteCurrentRow will delete the row completely and remove it from the grid completely (not be saved in the database).
                            .ModelGroup_RepatAssetGrid.DeleteCurrentRow()
                        Else
                            '' We must set the rows to deleted in our IsDeleted column. Nothing will actually be deleted until the business logic object "ModelGroup_RepatAsset_Delete" method
                            '' is invoked which will delete all rows in the given table for that ID
                            .ModelGroup_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISDELETED) = Not .ModelGroup_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .ModelGroup_RepatAssetGrid.RepaintCurrentRow()
                        .ModelGroup_RepatAssetGrid.IsDirty = True
                        ModelGroup_RepatAssetGrid_GridChanged(.ModelGroup_RepatAssetGrid, .ModelGroup_RepatAssetGrid.CurrentRow)

                End Select

            End With

        End Sub

        Public Sub ModelGroupItem_RepatAssetGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With Me._cfg.Fields

                Select Case buttonName

                    ' The key is ModelGroupItemID, the same column used above to decide whether a
                    ' row is new when filling its defaults.
                    Case "MODELGROUPITEM_REPATASSETGRID_DELETEBUTTON"

                        '' Do not try and delete a row that was never inserted to the database
                        If (Not .ModelGroupItem_RepatAssetGrid.CurrentRow.IsAdded AndAlso .ModelGroupItem_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID) Is Nothing) Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        '' A ModelGroupItemID of nothing means it doesn't exist yet, so just delete the row from the grid
                        '' Otherwise, just update our IsDeleted column to toggle our Deleted Flag
                        If (.ModelGroupItem_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID) Is Nothing OrElse .ModelGroupItem_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID) Is System.DBNull.Value) Then
                            '' .ModelGroupItem_RepatAssetGrid.DeleteCurrentRow will delete the row completely and remove it from the grid completely (not be saved in the database).
                            .ModelGroupItem_RepatAssetGrid.DeleteCurrentRow()
                        Else
                            '' We must set the rows to deleted in our IsDeleted column. Nothing will actually be deleted until the business logic object "ModelGroupItem_RepatAsset_Delete" method
                            '' is invoked which will delete all rows in the given table for that ID
                            .ModelGroupItem_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISDELETED) = Not .ModelGroupItem_RepatAssetGrid.CurrentRow.Value(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .ModelGroupItem_RepatAssetGrid.RepaintCurrentRow()
                        .ModelGroupItem_RepatAssetGrid.IsDirty = True
                        ' Call this after the flag and IsDirty are updated, so the handler sees
                        ' the new row state.
                        ModelGroupItem_RepatAssetGrid_GridChanged(.ModelGroupItem_RepatAssetGrid, .ModelGroupItem_RepatAssetGrid.CurrentRow)

                End Select

            End With

        End Sub

#End Region

#Region " Row Click Logic "

        Friend Sub ClientTypeItemGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' Only a click on the error button column of a flagged row shows anything. AndAlso
                ' keeps the Boolean cast from running for clicks on other columns. The flag must
                ' hold a value that converts to Boolean whenever the error button is clicked.
                If column.Equals(.ClientTypeItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ClientTypeItemGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    '' Unpack the error message
                    If row.Value(.ClientTypeItemGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(.ClientTypeItemGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub

        Friend Sub ContactGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' This is the same rule as ClientTypeItemGrid_RowClick. Only the error button
                ' column of a flagged row opens a message box.
                If column.Equals(.ContactGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ContactGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    '' Unpack the error message
                    If row.Value(.ContactGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(.ContactGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub

        Friend Sub ClientInvoiceLineTypeGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' This is the same rule as ClientTypeItemGrid_RowClick. Empty or Nothing error
                ' text shows the fallback message.
                If column.Equals(.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    '' Unpack the error message
                    If row.Value(.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub


        Friend Sub ClientInvoiceGroupGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' This is the same rule as ClientTypeItemGrid_RowClick, applied to the invoice
                ' group grid's error columns.
                If column.Equals(.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    '' Unpack the error message
                    If row.Value(.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub


        Friend Sub ClientAssetModelGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' This is the same rule as ClientTypeItemGrid_RowClick, applied to the asset model
                ' grid's error columns.
                If column.Equals(.ClientAssetModelGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ClientAssetModelGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    '' Unpack the error message
                    If row.Value(.ClientAssetModelGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(.ClientAssetModelGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub


        Friend Sub ClientBadgeLabelGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' This is the same rule as ClientTypeItemGrid_RowClick, applied to the badge label
                ' grid's error columns.
                If column.Equals(.ClientBadgeLabelGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ClientBadgeLabelGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    '' Unpack the error message
                    If row.Value(.ClientBadgeLabelGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(.ClientBadgeLabelGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub

        Friend Sub ClientAssetTypeGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields

                ' This is the same rule as ClientTypeItemGrid_RowClick, applied to the asset type
                ' grid's error columns.
                If column.Equals(.ClientAssetTypeGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ClientAssetTypeGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    '' Unpack the error message
                    If row.Value(.ClientAssetTypeGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(.ClientAssetTypeGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
