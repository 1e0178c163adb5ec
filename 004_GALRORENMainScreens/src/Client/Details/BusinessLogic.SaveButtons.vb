' Handles the save, cancel and delete buttons of the client details screen, tidies unfinished new
' rows when focus leaves a child grid, and labels the detail tabs with record counts. Each save
' handler first checks that the button's current permission is EditRecord, then asks
' _cfg.DataBinder to save and chooses between a full _cfg.Refresh and a grid-only refresh with an
' error message. Only the main save runs the binder's pre-save check and the custom Main_PreSave
' hook, and it saves the main fields before the client type item grid. _cfg is the state shared by
' every handler here: its Fields hold the controls, its DataBinder does the saving and refreshing,
' and its CustomMethodResult carries the last hook result.
Imports RalnoRo
Imports GALROREN.Common
Imports GALROREN.Common.DAL

Namespace Client.Details

    Partial Class BusinessLogic

#Region " Save Methods "

        ''' <summary>
        ''' Saves the main client fields and then the client type item grid as one click. A failure
        ''' in the pre-save hook stops everything before any data is written, and a failed main save
        ''' skips the grid save.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Both flags start True, so each one turns False only through a save call that reports
            ' failure.
            Dim mainFieldsSaveOK As Boolean = True
            Dim ClientTypeItemGridSaveOK As Boolean = True

            With _cfg.Fields

                ' AndAlso means the binder's Main_PreSave check runs only for a user whose
                ' permission on this button is EditRecord. If either condition is False, the
                ' handler does nothing.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord AndAlso _cfg.DataBinder.Main_PreSave Then
                    Try
                        ' The hook's result is kept on _cfg so other code can read it. A result
                        ' with Success False cancels the save, and its message is shown only when
                        ' HasMessage is set.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then
                                WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                            End If
                            ' Leaves before Main_Save, so nothing is written when the hook
                            ' declines.
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ' An exception from the custom hook is logged under this handler's name
                        ' and also cancels the save, the same as a declined result.
                        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "MainSaveButton_Click")
                        Exit Sub
                    End Try

                    ' The main fields are saved before the grid, and the grid save depends on this
                    ' result.
                    mainFieldsSaveOK = _cfg.DataBinder.Main_Save

                    If mainFieldsSaveOK Then
                        ' ClientTypeItemGridSaveOK is still True here, so the grid save always
                        ' runs once the main save succeeds.
                        If ClientTypeItemGridSaveOK Then
                            ClientTypeItemGridSaveOK = _cfg.DataBinder.ClientTypeItemGrid_Save
                        End If

                        ' A grid with IsPartialSuccess keeps whatever SaveErrorMessage it already
                        ' holds. Otherwise the message is rebuilt from the error count, or cleared
                        ' when there is no error.
                        If .ClientTypeItemGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ClientTypeItemGrid.HasError Then
                            ' The count comes from the grid itself. For example, an ErrorCount of
                            ' 3 gives "3 record(s) could not be saved. ..."
                            .ClientTypeItemGrid.SaveErrorMessage = $"{.ClientTypeItemGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            ' Clearing the message means a later HasError check cannot show text
                            ' left over from an earlier failed save.
                            .ClientTypeItemGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    ' There are three outcomes. If both saves succeed, the screen runs
                    ' _cfg.Refresh. If only the grid fails, only the grid is refreshed so its
                    ' error icons stay visible. If the main save fails, nothing is refreshed and
                    ' the edits stay on screen.
                    If mainFieldsSaveOK And ClientTypeItemGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        ' Refreshing only this grid leaves the main fields as they were just saved
                        ' while the grid shows the state after the save.
                        _cfg.DataBinder.Refresh_ClientTypeItemGrid()
                        If .ClientTypeItemGrid.HasError Then
                            ' Shows the SaveErrorMessage set above, or the message kept from
                            ' before when the grid reported partial success.
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ClientTypeItemGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the contact grid and follows the same steps as the grid part of the main
        ''' save. There is no pre-save check or custom hook, and no main fields are saved here.
        ''' </summary>
        Public Sub ContactSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' mainFieldsSaveOK stays True in this handler, so the grid save always runs. A failed
            ' grid save therefore always leads to the grid-only refresh branch.
            Dim mainFieldsSaveOK As Boolean = True
            Dim ContactGridSaveOK As Boolean = True

            With _cfg.Fields

                ' Users without EditRecord permission on this button get no save, refresh or
                ' message.
                If .ContactSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ContactGridSaveOK Then
                            ContactGridSaveOK = _cfg.DataBinder.ContactGrid_Save
                        End If

                        ' Sets the contact grid's SaveErrorMessage the same way as the main save:
                        ' left alone on partial success, rebuilt from ErrorCount on error, and
                        ' cleared otherwise.
                        If .ContactGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ContactGrid.HasError Then
                            .ContactGrid.SaveErrorMessage = $"{.ContactGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ContactGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    ' A successful grid save refreshes the whole screen through _cfg. A failed one
                    ' refreshes only the contact grid and shows its message if HasError is set.
                    If mainFieldsSaveOK And ContactGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ContactGrid()
                        If .ContactGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ContactGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves the invoice settings fields, which have no child grid. The binder's
        ''' InvoiceSettings_PreSave must return True first, and it is called only for users with
        ''' EditRecord permission.
        ''' </summary>
        Public Sub InvoiceSettingsSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' fieldsSaveOK is never set to False, so whether the screen refreshes depends only on
            ' the result of InvoiceSettings_Save.
            Dim fieldsSaveOK As Boolean = True

            With _cfg.Fields

                If .InvoiceSettingsSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord AndAlso _cfg.DataBinder.InvoiceSettings_PreSave Then

                    ' The non-short-circuit And still calls InvoiceSettings_Save every time. When
                    ' the save returns False, the screen is not refreshed and no message is shown
                    ' here.
                    If _cfg.DataBinder.InvoiceSettings_Save And fieldsSaveOK Then
                        _cfg.Refresh()
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the invoice line type grid, with the same permission check, message handling
        ''' and refresh choice as the contact grid save.
        ''' </summary>
        Public Sub ClientInvoiceLineTypeSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ClientInvoiceLineTypeGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ClientInvoiceLineTypeSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ClientInvoiceLineTypeGridSaveOK Then
                            ' This is the only data this button writes. The always-True
                            ' mainFieldsSaveOK sends any failure to the grid-only refresh below.
                            ClientInvoiceLineTypeGridSaveOK = _cfg.DataBinder.ClientInvoiceLineTypeGrid_Save
                        End If

                        If .ClientInvoiceLineTypeGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ClientInvoiceLineTypeGrid.HasError Then
                            .ClientInvoiceLineTypeGrid.SaveErrorMessage = $"{.ClientInvoiceLineTypeGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ClientInvoiceLineTypeGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ClientInvoiceLineTypeGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        ' Only this grid is reloaded after a failed save, so the rest of the
                        ' screen keeps its current values.
                        _cfg.DataBinder.Refresh_ClientInvoiceLineTypeGrid()
                        If .ClientInvoiceLineTypeGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ClientInvoiceLineTypeGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the invoice group grid and follows the same steps as the other grid save
        ''' buttons.
        ''' </summary>
        Public Sub ClientInvoiceGroupSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ClientInvoiceGroupGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ClientInvoiceGroupSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ClientInvoiceGroupGridSaveOK Then
                            ' The grid's save result alone decides between the full refresh and
                            ' the grid-only refresh below.
                            ClientInvoiceGroupGridSaveOK = _cfg.DataBinder.ClientInvoiceGroupGrid_Save
                        End If

                        If .ClientInvoiceGroupGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ClientInvoiceGroupGrid.HasError Then
                            ' The message is rebuilt from this grid's own ErrorCount, so each grid
                            ' reports only its own failures.
                            .ClientInvoiceGroupGrid.SaveErrorMessage = $"{.ClientInvoiceGroupGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ClientInvoiceGroupGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ClientInvoiceGroupGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ClientInvoiceGroupGrid()
                        If .ClientInvoiceGroupGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ClientInvoiceGroupGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the client asset model grid and follows the same steps as the other grid save
        ''' buttons.
        ''' </summary>
        Public Sub ClientAssetModelSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ClientAssetModelGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ClientAssetModelSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ClientAssetModelGridSaveOK Then
                            ClientAssetModelGridSaveOK = _cfg.DataBinder.ClientAssetModelGrid_Save
                        End If

                        If .ClientAssetModelGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ClientAssetModelGrid.HasError Then
                            ' If the grid reports partial success, this branch is skipped and any
                            ' earlier message is kept. That kept message is the one shown if
                            ' HasError is also set.
                            .ClientAssetModelGrid.SaveErrorMessage = $"{.ClientAssetModelGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ClientAssetModelGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ClientAssetModelGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ClientAssetModelGrid()
                        If .ClientAssetModelGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ClientAssetModelGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the badge/label grid and follows the same steps as the other grid save
        ''' buttons.
        ''' </summary>
        Public Sub ClientBadgeLabelSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ClientBadgeLabelGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ClientBadgeLabelSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ClientBadgeLabelGridSaveOK Then
                            ClientBadgeLabelGridSaveOK = _cfg.DataBinder.ClientBadgeLabelGrid_Save
                        End If

                        If .ClientBadgeLabelGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ClientBadgeLabelGrid.HasError Then
                            .ClientBadgeLabelGrid.SaveErrorMessage = $"{.ClientBadgeLabelGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ClientBadgeLabelGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ClientBadgeLabelGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        ' After a failed save the grid is refreshed before the message is shown,
                        ' so the error icons the message refers to are on screen.
                        _cfg.DataBinder.Refresh_ClientBadgeLabelGrid()
                        If .ClientBadgeLabelGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ClientBadgeLabelGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the client asset type grid and follows the same steps as the other grid save
        ''' buttons.
        ''' </summary>
        Public Sub ClientAssetTypeSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ClientAssetTypeGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ClientAssetTypeSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ClientAssetTypeGridSaveOK Then
                            ClientAssetTypeGridSaveOK = _cfg.DataBinder.ClientAssetTypeGrid_Save
                        End If

                        If .ClientAssetTypeGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ClientAssetTypeGrid.HasError Then
                            .ClientAssetTypeGrid.SaveErrorMessage = $"{.ClientAssetTypeGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ClientAssetTypeGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    ' A full _cfg.Refresh happens only when this grid saved without failure.
                    If mainFieldsSaveOK And ClientAssetTypeGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ClientAssetTypeGrid()
                        If .ClientAssetTypeGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ClientAssetTypeGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the foreign asset model group grid and follows the same steps as the other
        ''' grid save buttons.
        ''' </summary>
        Public Sub ModelGroup_ForeignAssetSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ModelGroup_ForeignAssetGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ModelGroup_ForeignAssetSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ModelGroup_ForeignAssetGridSaveOK Then
                            ModelGroup_ForeignAssetGridSaveOK = _cfg.DataBinder.ModelGroup_ForeignAssetGrid_Save
                        End If

                        If .ModelGroup_ForeignAssetGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ModelGroup_ForeignAssetGrid.HasError Then
                            .ModelGroup_ForeignAssetGrid.SaveErrorMessage = $"{.ModelGroup_ForeignAssetGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ModelGroup_ForeignAssetGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ModelGroup_ForeignAssetGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ModelGroup_ForeignAssetGrid()
                        If .ModelGroup_ForeignAssetGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ModelGroup_ForeignAssetGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the foreign asset model group item grid and follows the same steps as the
        ''' other grid save buttons. Its own Leave handler and ResetCounts call are below.
        ''' </summary>
        Public Sub ModelGroupItem_ForeignAssetSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ModelGroupItem_ForeignAssetGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ModelGroupItem_ForeignAssetGridSaveOK Then
                            ModelGroupItem_ForeignAssetGridSaveOK = _cfg.DataBinder.ModelGroupItem_ForeignAssetGrid_Save
                        End If

                        If .ModelGroupItem_ForeignAssetGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ModelGroupItem_ForeignAssetGrid.HasError Then
                            .ModelGroupItem_ForeignAssetGrid.SaveErrorMessage = $"{.ModelGroupItem_ForeignAssetGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ModelGroupItem_ForeignAssetGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ModelGroupItem_ForeignAssetGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ModelGroupItem_ForeignAssetGrid()
                        If .ModelGroupItem_ForeignAssetGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ModelGroupItem_ForeignAssetGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the repat asset model group grid and follows the same steps as the other grid
        ''' save buttons.
        ''' </summary>
        Public Sub ModelGroup_RepatAssetSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ModelGroup_RepatAssetGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ModelGroup_RepatAssetSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ModelGroup_RepatAssetGridSaveOK Then
                            ModelGroup_RepatAssetGridSaveOK = _cfg.DataBinder.ModelGroup_RepatAssetGrid_Save
                        End If

                        If .ModelGroup_RepatAssetGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ModelGroup_RepatAssetGrid.HasError Then
                            .ModelGroup_RepatAssetGrid.SaveErrorMessage = $"{.ModelGroup_RepatAssetGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ModelGroup_RepatAssetGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ModelGroup_RepatAssetGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ModelGroup_RepatAssetGrid()
                        If .ModelGroup_RepatAssetGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ModelGroup_RepatAssetGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves only the repat asset model group item grid and follows the same steps as the other
        ''' grid save buttons.
        ''' </summary>
        Public Sub ModelGroupItem_RepatAssetSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim mainFieldsSaveOK As Boolean = True
            Dim ModelGroupItem_RepatAssetGridSaveOK As Boolean = True

            With _cfg.Fields

                If .ModelGroupItem_RepatAssetSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EditRecord Then
                    If mainFieldsSaveOK Then
                        If ModelGroupItem_RepatAssetGridSaveOK Then
                            ModelGroupItem_RepatAssetGridSaveOK = _cfg.DataBinder.ModelGroupItem_RepatAssetGrid_Save
                        End If

                        If .ModelGroupItem_RepatAssetGrid.IsPartialSuccess Then
                            ' do nothing
                        ElseIf .ModelGroupItem_RepatAssetGrid.HasError Then
                            .ModelGroupItem_RepatAssetGrid.SaveErrorMessage = $"{.ModelGroupItem_RepatAssetGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .ModelGroupItem_RepatAssetGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If mainFieldsSaveOK And ModelGroupItem_RepatAssetGridSaveOK Then
                        _cfg.Refresh()
                    ElseIf mainFieldsSaveOK Then
                        _cfg.DataBinder.Refresh_ModelGroupItem_RepatAssetGrid()
                        If .ModelGroupItem_RepatAssetGrid.HasError Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(.ModelGroupItem_RepatAssetGrid.SaveErrorMessage, False)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Discards pending edits. A record that has no ClientID closes the screen, and an existing
        ''' record is reloaded after its grid counts are reset.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' No ClientID means the record has never been saved, so there is nothing to reload
                ' and the screen closes instead.
                If Not .ClientID.HasValue Then
                    ' The binder is marked clean before the close, so CloseScreen runs with no
                    ' pending changes flagged.
                    _cfg.DataBinder.IsDirty = False
                    ' Control permissions are recalculated for a cancel before the screen closes.
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Cancel, Nothing)
                    WinForms.Base.MainForm.CloseScreen(_cfg)
                    Exit Sub
                End If

                ' All eleven child grids reset their counts before the refresh, so no grid carries
                ' counts from an earlier save attempt into the refreshed view.
                .ClientTypeItemGrid.ResetCounts()
                .ContactGrid.ResetCounts()
                .ClientInvoiceLineTypeGrid.ResetCounts()
                .ClientInvoiceGroupGrid.ResetCounts()
                .ClientAssetModelGrid.ResetCounts()
                .ClientBadgeLabelGrid.ResetCounts()
                .ClientAssetTypeGrid.ResetCounts()
                .ModelGroup_ForeignAssetGrid.ResetCounts()
                .ModelGroupItem_ForeignAssetGrid.ResetCounts()
                .ModelGroup_RepatAssetGrid.ResetCounts()
                .ModelGroupItem_RepatAssetGrid.ResetCounts()

                ' This refresh happens only for a record that already has a ClientID.
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Deletes the record after the user confirms, and closes the screen only if the delete
        ''' succeeds.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' Any answer other than Yes leaves the record and the screen as they are.
                If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    ' If Delete returns False, the screen stays open with the record still loaded.
                    If _cfg.DataBinder.Delete() Then
                        WinForms.Base.MainForm.CloseScreen(_cfg)
                    End If
                End If

            End With

        End Sub


#End Region

#Region " Child Grid Handling "

        ''' <summary>
        ''' Runs when focus leaves the client type item grid. An unfinished new row that fails
        ''' validation is removed so it does not stay in the grid.
        ''' </summary>
        Friend Sub ClientTypeItemGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' The Nothing check must come before IsNewRow, and AndAlso keeps that order safe.
                ' ClientTypeItemGrid_RowIsValid runs last and checks only the current new row.
                If Not .ClientTypeItemGrid.CurrentRow(False) Is Nothing AndAlso .ClientTypeItemGrid.CurrentRow(False).IsNewRow AndAlso Not ClientTypeItemGrid_RowIsValid(.ClientTypeItemGrid.CurrentRow(False)) Then
                    ' Only the current row is deleted, and only when all three conditions hold.
                    ' Existing rows and valid new rows are kept for the next save.
                    .ClientTypeItemGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the contact grid: a current new row that fails ContactGrid_RowIsValid
        ''' is deleted when focus leaves.
        ''' </summary>
        Friend Sub ContactGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' AndAlso stops at the first False condition, so IsNewRow and the validity check
                ' never run on a Nothing row.
                If Not .ContactGrid.CurrentRow(False) Is Nothing AndAlso .ContactGrid.CurrentRow(False).IsNewRow AndAlso Not ContactGrid_RowIsValid(.ContactGrid.CurrentRow(False)) Then
                    .ContactGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the invoice line type grid, using that grid's own row validation.
        ''' </summary>
        Friend Sub ClientInvoiceLineTypeGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ClientInvoiceLineTypeGrid.CurrentRow(False) Is Nothing AndAlso .ClientInvoiceLineTypeGrid.CurrentRow(False).IsNewRow AndAlso Not ClientInvoiceLineTypeGrid_RowIsValid(.ClientInvoiceLineTypeGrid.CurrentRow(False)) Then
                    .ClientInvoiceLineTypeGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the invoice group grid, using that grid's own row validation.
        ''' </summary>
        Friend Sub ClientInvoiceGroupGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ClientInvoiceGroupGrid.CurrentRow(False) Is Nothing AndAlso .ClientInvoiceGroupGrid.CurrentRow(False).IsNewRow AndAlso Not ClientInvoiceGroupGrid_RowIsValid(.ClientInvoiceGroupGrid.CurrentRow(False)) Then
                    .ClientInvoiceGroupGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the client asset model grid, using that grid's own row validation.
        ''' </summary>
        Friend Sub ClientAssetModelGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ClientAssetModelGrid.CurrentRow(False) Is Nothing AndAlso .ClientAssetModelGrid.CurrentRow(False).IsNewRow AndAlso Not ClientAssetModelGrid_RowIsValid(.ClientAssetModelGrid.CurrentRow(False)) Then
                    .ClientAssetModelGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the badge/label grid, using that grid's own row validation.
        ''' </summary>
        Friend Sub ClientBadgeLabelGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ClientBadgeLabelGrid.CurrentRow(False) Is Nothing AndAlso .ClientBadgeLabelGrid.CurrentRow(False).IsNewRow AndAlso Not ClientBadgeLabelGrid_RowIsValid(.ClientBadgeLabelGrid.CurrentRow(False)) Then
                    .ClientBadgeLabelGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the client asset type grid, using that grid's own row validation.
        ''' </summary>
        Friend Sub ClientAssetTypeGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ClientAssetTypeGrid.CurrentRow(False) Is Nothing AndAlso .ClientAssetTypeGrid.CurrentRow(False).IsNewRow AndAlso Not ClientAssetTypeGrid_RowIsValid(.ClientAssetTypeGrid.CurrentRow(False)) Then
                    .ClientAssetTypeGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the foreign asset model group grid, using that grid's own row
        ''' validation.
        ''' </summary>
        Friend Sub ModelGroup_ForeignAssetGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ModelGroup_ForeignAssetGrid.CurrentRow(False) Is Nothing AndAlso .ModelGroup_ForeignAssetGrid.CurrentRow(False).IsNewRow AndAlso Not ModelGroup_ForeignAssetGrid_RowIsValid(.ModelGroup_ForeignAssetGrid.CurrentRow(False)) Then
                    .ModelGroup_ForeignAssetGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the foreign asset model group item grid, using that grid's own row
        ''' validation.
        ''' </summary>
        Friend Sub ModelGroupItem_ForeignAssetGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ModelGroupItem_ForeignAssetGrid.CurrentRow(False) Is Nothing AndAlso .ModelGroupItem_ForeignAssetGrid.CurrentRow(False).IsNewRow AndAlso Not ModelGroupItem_ForeignAssetGrid_RowIsValid(.ModelGroupItem_ForeignAssetGrid.CurrentRow(False)) Then
                    .ModelGroupItem_ForeignAssetGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the repat asset model group grid, using that grid's own row validation.
        ''' </summary>
        Friend Sub ModelGroup_RepatAssetGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ModelGroup_RepatAssetGrid.CurrentRow(False) Is Nothing AndAlso .ModelGroup_RepatAssetGrid.CurrentRow(False).IsNewRow AndAlso Not ModelGroup_RepatAssetGrid_RowIsValid(.ModelGroup_RepatAssetGrid.CurrentRow(False)) Then
                    .ModelGroup_RepatAssetGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Same cleanup for the repat asset model group item grid, using that grid's own row
        ''' validation.
        ''' </summary>
        Friend Sub ModelGroupItem_RepatAssetGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not .ModelGroupItem_RepatAssetGrid.CurrentRow(False) Is Nothing AndAlso .ModelGroupItem_RepatAssetGrid.CurrentRow(False).IsNewRow AndAlso Not ModelGroupItem_RepatAssetGrid_RowIsValid(.ModelGroupItem_RepatAssetGrid.CurrentRow(False)) Then
                    .ModelGroupItem_RepatAssetGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

#End Region

#Region " Tab Handling "

        ''' <summary>
        ''' Sets the captions of eight tabs, each found by the string key passed to SetCaption. A
        ''' saved record's captions include a count, and an unsaved record's do not.
        ''' </summary>
        Friend Sub ApplyTabCount()

            With _cfg.Fields

                ' Counts are read only when the record has a ClientID. An unsaved record gets the
                ' plain captions below.
                If .ClientID.HasValue Then
                    ' Each count is read from the screen's cached values as an Integer? and placed
                    ' in brackets. For example, a cached contact count of 4 gives "Contacts (4)".
                    .Tabs.SetCaption("Contact", "Contacts (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.CONTACTCOUNT, True) & ")")
                    .Tabs.SetCaption("ClientInvoiceLineType", "Invoice Line Types (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.CLIENTINVOICELINETYPECOUNT, True) & ")")
                    .Tabs.SetCaption("ClientInvoiceGroup", "Invoice Groups (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.CLIENTINVOICEGROUPCOUNT, True) & ")")
                    .Tabs.SetCaption("ClientAssetModel", "Assets per Layer (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.CLIENTASSETMODELCOUNT, True) & ")")
                    .Tabs.SetCaption("ClientBadgeLabel", "Accepted Badge/Labels (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.CLIENTBADGELABELCOUNT, True) & ")")
                    .Tabs.SetCaption("ClientAssetType", "Foreign Defaults (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.CLIENTASSETTYPECOUNT, True) & ")")
                    ' The model group tab shows FOREIGNASSETMODELGROUPCOUNT. The model group item
                    ' grids have no tab caption set here.
                    .Tabs.SetCaption("ModelGroup_ForeignAsset", "Foreign Model Groups (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.FOREIGNASSETMODELGROUPCOUNT, True) & ")")
                    .Tabs.SetCaption("ModelGroup_RepatAsset", "Repat Model Groups (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.REPATASSETMODELGROUPCOUNT, True) & ")")
                Else
                    ' The text matches the counted captions without the brackets, so a caption
                    ' changes only by its count once the record is saved.
                    .Tabs.SetCaption("Contact", "Contacts")
                    .Tabs.SetCaption("ClientInvoiceLineType", "Invoice Line Types")
                    .Tabs.SetCaption("ClientInvoiceGroup", "Invoice Groups")
                    .Tabs.SetCaption("ClientAssetModel", "Assets per Layer")
                    .Tabs.SetCaption("ClientBadgeLabel", "Accepted Badge/Labels")
                    .Tabs.SetCaption("ClientAssetType", "Foreign Defaults")
                    .Tabs.SetCaption("ModelGroup_ForeignAsset", "Foreign Model Groups")
                    .Tabs.SetCaption("ModelGroup_RepatAsset", "Repat Model Groups")
                End If

            End With

        End Sub


#End Region

    End Class

End Namespace
