' Works out, from the current record state, which client invoice detail grids are read-only and
' which of their row buttons are hidden, and reacts to grid edits and grid button clicks. Each
' RefreshState_ method reads GetState once, resets the grid's permissions and those of its button
' columns, and lowers them for each state flag that is true. It then applies the column
' permissions and sends any failure to the screen's abort-and-close path. Each GridChanged handler
' stores a row's validity in its ISVALID column and then refreshes that grid's control
' permissions. The ButtonClick handlers pick an action from the button name: they open a related
' screen with values from the row, or they mark or remove a query row.
Namespace ClientInvoice.Details


    Partial Public Class BusinessLogic

#Region "Permissions"

        ''' <summary>
        ''' Sets the query grid and its edit and delete columns from the current state. Every flag
        ''' that is true writes the same restriction to each target, so the order of the If lines
        ''' does not matter and one true flag is enough. For example, with IsComplete False and
        ''' IsStatementCancelled True, the grid becomes ReadOnly and both buttons become Hidden.
        ''' With no flag set, the values from ResetState stay in place.
        ''' </summary>
        Public Sub RefreshState_ClientInvoiceQueryGrid()

            Try

                With _cfg.Fields
                    ' The state is read once and reused for every check below, so all targets are
                    ' judged against the same snapshot.
                    Dim state = GetState()

                    ' Resetting first clears restrictions left by an earlier call. Without it, a
                    ' state that no longer applies would keep the grid read-only or the buttons
                    ' hidden.
                    .ClientInvoiceQueryGrid.ControlPermissions.ResetState()
                    Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.ResetState()
                    Fields.ClientInvoiceQueryGrid_Columns.DeleteButton.ControlPermissions.ResetState()

                    ' The grid gets ReadOnly while its row buttons get Hidden below, so the grid
                    ' stays visible and only editing is blocked.
                    If state.IsComplete Then .ClientInvoiceQueryGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsInvoiceConfirmed Then .ClientInvoiceQueryGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsStatementCancelled Then .ClientInvoiceQueryGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsStatementConfirmedPendingFile Then .ClientInvoiceQueryGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsComplete Then Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsInvoiceConfirmed Then Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsStatementCancelled Then Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If state.IsStatementConfirmedPendingFile Then Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If state.IsComplete Then Fields.ClientInvoiceQueryGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsInvoiceConfirmed Then Fields.ClientInvoiceQueryGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsStatementCancelled Then Fields.ClientInvoiceQueryGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If state.IsStatementConfirmedPendingFile Then Fields.ClientInvoiceQueryGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' The two button columns are applied explicitly after their state permission
                    ' is set. Only the values assigned above take effect here.
                    Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.ApplyPermissionType()
                    Fields.ClientInvoiceQueryGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
                End With

            Catch aEX As Common.Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on to the
                ' abort. Any other exception takes the shorter overload below.
                _cfg.SetAbortAndClose(aEX, aEX.Message, aEX.ParameterText, aEX.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs whether or not an exception was caught here. If an abort flag was set,
                ' it raises the critical screen error even when this method did not set the flag.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Same pattern as the query grid, with one more flag: IsNotStatementOpenQuery also makes
        ''' the debit line grid read-only and hides its edit and delete buttons. So these rows are
        ''' editable only when no blocking flag is true and that flag is False.
        ''' </summary>
        Public Sub RefreshState_ClientInvoiceDebitLineGrid()

            Try

                With _cfg.Fields
                    Dim state = GetState()

                    .ClientInvoiceDebitLineGrid.ControlPermissions.ResetState()
                    Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.ResetState()
                    Fields.ClientInvoiceDebitLineGrid_Columns.DeleteButton.ControlPermissions.ResetState()

                    If state.IsComplete Then .ClientInvoiceDebitLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsInvoiceConfirmed Then .ClientInvoiceDebitLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsNotStatementOpenQuery Then .ClientInvoiceDebitLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsStatementCancelled Then .ClientInvoiceDebitLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsStatementConfirmedPendingFile Then .ClientInvoiceDebitLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsComplete Then Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsInvoiceConfirmed Then Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsNotStatementOpenQuery Then Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsStatementCancelled Then Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If state.IsStatementConfirmedPendingFile Then Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If state.IsComplete Then Fields.ClientInvoiceDebitLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsInvoiceConfirmed Then Fields.ClientInvoiceDebitLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsNotStatementOpenQuery Then Fields.ClientInvoiceDebitLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsStatementCancelled Then Fields.ClientInvoiceDebitLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If state.IsStatementConfirmedPendingFile Then Fields.ClientInvoiceDebitLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.ApplyPermissionType()
                    Fields.ClientInvoiceDebitLineGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
                End With

            Catch aEX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(aEX, aEX.Message, aEX.ParameterText, aEX.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Like the debit grid, but the credit grid has no edit button. Besides the delete button,
        ''' it restricts the RelatedClientInvoiceSummaryLineNo column.
        ''' </summary>
        Public Sub RefreshState_ClientInvoiceCreditLineGrid()

            Try

                With _cfg.Fields
                    Dim state = GetState()

                    .ClientInvoiceCreditLineGrid.ControlPermissions.ResetState()
                    Fields.ClientInvoiceCreditLineGrid_Columns.DeleteButton.ControlPermissions.ResetState()
                    Fields.ClientInvoiceCreditLineGrid_Columns.RelatedClientInvoiceSummaryLineNo.ControlPermissions.ResetState()

                    If state.IsComplete Then .ClientInvoiceCreditLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsInvoiceConfirmed Then .ClientInvoiceCreditLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsNotStatementOpenQuery Then .ClientInvoiceCreditLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If state.IsStatementCancelled Then .ClientInvoiceCreditLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsStatementConfirmedPendingFile Then .ClientInvoiceCreditLineGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    ' IsManual affects only the related summary line column. It is checked
                    ' separately from the other flags, so a manual invoice in an otherwise
                    ' editable state still gets this one column as ReadOnly.
                    If state.IsManual Then Fields.ClientInvoiceCreditLineGrid_Columns.RelatedClientInvoiceSummaryLineNo.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsComplete Then Fields.ClientInvoiceCreditLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsInvoiceConfirmed Then Fields.ClientInvoiceCreditLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsNotStatementOpenQuery Then Fields.ClientInvoiceCreditLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If state.IsStatementCancelled Then Fields.ClientInvoiceCreditLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If state.IsStatementConfirmedPendingFile Then Fields.ClientInvoiceCreditLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' Only the two column permissions are applied here, and the delete button and
                    ' the related-line column are applied in the same call sequence.
                    Fields.ClientInvoiceCreditLineGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
                    Fields.ClientInvoiceCreditLineGrid_Columns.RelatedClientInvoiceSummaryLineNo.ControlPermissions.ApplyPermissionType()
                End With

            Catch aEX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(aEX, aEX.Message, aEX.ParameterText, aEX.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' The file grid responds to one flag only. IsStatementCancelled makes the grid and its
        ''' IsClientVisible column read-only and hides delete. In every other state, including
        ''' complete or confirmed, files stay editable.
        ''' </summary>
        Public Sub RefreshState_ClientInvoiceFileGrid()

            Try

                With _cfg.Fields
                    Dim state = GetState()

                    .ClientInvoiceFileGrid.ControlPermissions.ResetState()
                    Fields.ClientInvoiceFileGrid_Columns.DeleteButton.ControlPermissions.ResetState()
                    Fields.ClientInvoiceFileGrid_Columns.IsClientVisible.ControlPermissions.ResetState()

                    If state.IsStatementCancelled Then .ClientInvoiceFileGrid.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsStatementCancelled Then Fields.ClientInvoiceFileGrid_Columns.IsClientVisible.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    If state.IsStatementCancelled Then Fields.ClientInvoiceFileGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    Fields.ClientInvoiceFileGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
                    Fields.ClientInvoiceFileGrid_Columns.IsClientVisible.ControlPermissions.ApplyPermissionType()
                End With

            Catch aEX As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(aEX, aEX.Message, aEX.ParameterText, aEX.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Runs after a change in the query grid. A real row first gets its validity recomputed,
        ''' and then permissions are refreshed with the grid's name and no specific interaction
        ''' type.
        ''' </summary>
        Public Sub ClientInvoiceQueryGrid_GridChanged(sender As Object,
                                                      row As RalnoRo.WinForms.Controls.Grids.GridRow)

            ' A Nothing row skips validation but still triggers the permission refresh, so a
            ' grid-level change with no current row still updates the controls.
            If Not row Is Nothing Then
                row.Value(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISVALID) = ClientInvoiceQueryGrid_RowIsValid(row)
            End If

            ClientInvoiceQuery_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotSpecified,
                                                    _cfg.Fields.ClientInvoiceQueryGrid.Name)

        End Sub

        ''' <summary>
        ''' Same flow as the query grid handler, for debit line rows.
        ''' </summary>
        Public Sub ClientInvoiceDebitLineGrid_GridChanged(sender As Object,
                                                          row As RalnoRo.WinForms.Controls.Grids.GridRow)

            If Not row Is Nothing Then
                row.Value(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISVALID) = ClientInvoiceDebitLineGrid_RowIsValid(row)
            End If

            ClientInvoiceDebitLine_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotSpecified,
                                                    _cfg.Fields.ClientInvoiceDebitLineGrid.Name)

        End Sub

        ''' <summary>
        ''' Same flow as the query grid handler, for credit line rows.
        ''' </summary>
        Public Sub ClientInvoiceCreditLineGrid_GridChanged(sender As Object,
                                                           row As RalnoRo.WinForms.Controls.Grids.GridRow)

            If Not row Is Nothing Then
                row.Value(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISVALID) = ClientInvoiceCreditLineGrid_RowIsValid(row)
            End If

            ClientInvoiceCreditLine_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotSpecified,
                                                    _cfg.Fields.ClientInvoiceCreditLineGrid.Name)

        End Sub

        ''' <summary>
        ''' Same flow as the query grid handler, for file rows.
        ''' </summary>
        Public Sub ClientInvoiceFileGrid_GridChanged(sender As Object,
                                                     row As RalnoRo.WinForms.Controls.Grids.GridRow)

            If Not row Is Nothing Then
                row.Value(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISVALID) = ClientInvoiceFileGrid_RowIsValid(row)
            End If

            ClientInvoiceFile_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotSpecified,
                                                    _cfg.Fields.ClientInvoiceFileGrid.Name)

        End Sub

        ''' <summary>
        ''' Opens a related screen for the clicked summary line. Each case acts only when the row's
        ''' ClientInvoiceID is not Nothing; otherwise the click does nothing.
        ''' </summary>
        Public Sub ClientInvoiceSummaryLineGrid_ButtonClick(sender As Object,
                                                            buttonName As String,
                                                            row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    ' The line summary list takes the row's invoice, client, asset type and line
                    ' type, plus the From and To dates currently entered on this screen. Changing
                    ' those date boxes before clicking changes the range the new screen receives.
                    Case "CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON"
                        If Not row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientInvoiceID) Is Nothing Then
                            Dim spawnParams As Screens.ClientInvoiceLine_Summary.List.SpawnParameters =
                                New Screens.ClientInvoiceLine_Summary.List.SpawnParameters With
                                    {
                                    .AssetTypeID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.AssetTypeID),
                                    .ClientID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientID),
                                    .ClientInvoiceID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientInvoiceID),
                                    .HazardousBatteryConsignmentClientID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.HazardousBatteryConsignmentClientID),
                                    .InvoiceLineTypeID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.InvoiceLineTypeID),
                                    .ProcessedFromDate = _cfg.Fields.FromDateTextBox.Value,
                                    .ProcessedToDate = _cfg.Fields.ToDateTextBox.Value
                                   }
                            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ClientInvoiceLine_Summary.List.Configuration), spawnParams, False)
                        End If

                    ' Unlike the summary case, ClientInvoiceID comes from the screen's own field
                    ' rather than the row, and no dates are passed. The row's ClientInvoiceID is
                    ' still the value that decides whether the screen opens.
                    Case "CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTINVOICELINEBUTTON"
                        If Not row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientInvoiceID) Is Nothing Then
                            Dim spawnParams As Screens.ClientInvoiceLine.List.SpawnParameters =
                                New Screens.ClientInvoiceLine.List.SpawnParameters With
                                    {
                                    .AssetTypeID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.AssetTypeID),
                                    .ClientID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientID),
                                    .ClientInvoiceID = _cfg.Fields.ClientInvoiceID,
                                    .HazardousBatteryConsignmentClientID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.HazardousBatteryConsignmentClientID),
                                    .InvoiceLineTypeID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.InvoiceLineTypeID)
                                  }
                            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ClientInvoiceLine.List.Configuration), spawnParams, False)
                        End If

                    ' The client price list gets the row's client and line type and only the From
                    ' date from this screen.
                    Case "CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTPRICEBUTTON"
                        If Not row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientInvoiceID) Is Nothing Then
                            Dim spawnParams As Screens.ClientPrice.List.SpawnParameters =
                                New Screens.ClientPrice.List.SpawnParameters With
                                    {
                                    .ClientID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientID),
                                    .FromDate = _cfg.Fields.FromDateTextBox.Value,
                                    .InvoiceLineTypeID = row.Value(Fields.ClientInvoiceSummaryLineGrid_Columns.InvoiceLineTypeID)
                                   }
                            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ClientPrice.List.Configuration), spawnParams, False)
                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Handles the query grid's file, edit and delete buttons. The file and edit buttons need a
        ''' stored ClientInvoiceQueryID in the clicked row.
        ''' </summary>
        Public Sub ClientInvoiceQueryGrid_ButtonClick(sender As Object,
                                                      buttonName As String,
                                                      row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    ' The file details screen opens without waiting for a result, so this grid is
                    ' not refreshed from it.
                    Case "CLIENTINVOICEQUERYGRID_EDITFILESBUTTON"
                        If Not row.Value(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID) Is Nothing Then
                            Dim spawnParams As Screens.ClientInvoiceQuery.Details.SpawnParameters =
                                New Screens.ClientInvoiceQuery.Details.SpawnParameters With
                                    {
                                    .ClientInvoiceQueryID = row.Value(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID)
                                   }
                            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ClientInvoiceQuery.Details.Configuration), spawnParams, False)
                        End If

                    Case "CLIENTINVOICEQUERYGRID_EDITCLIENTINVOICEQUERYBUTTON"
                        If Not row.Value(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID) Is Nothing Then
                            Dim spawnParams As Screens.ClientInvoiceQuery.Editor.SpawnParameters =
                                New Screens.ClientInvoiceQuery.Editor.SpawnParameters With
                                    {
                                    .ClientInvoiceQueryID = row.Value(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID)
                                   }
                            ' The editor opens as a dialog, and its result decides whether this
                            ' screen reloads.
                            Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.ClientInvoiceQuery.Editor.Configuration), spawnParams)
                            ' The screen reloads after any result other than Cancel. It also
                            ' reloads after a cancel whose result reports row-version validation,
                            ' so the grid does not keep data the dialog found to be out of date.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If

                    ' Delete works on the grid's current row, not on the row argument. A stored
                    ' row is toggled in its deleted column, and a row without a stored ID is
                    ' removed from the grid.
                    Case "CLIENTINVOICEQUERYGRID_DELETEBUTTON"
                        ' A row that was not added in this session but has no ID (Nothing) matches
                        ' no stored record, so the user is told and the handler leaves before the
                        ' repaint and dirty steps.
                        If Not .ClientInvoiceQueryGrid.CurrentRow(False).IsAdded AndAlso .ClientInvoiceQueryGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID) Is Nothing Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        Else
                            ' Both Nothing and DBNull count as "no stored ID". A loaded row with
                            ' ID 42 toggles its deleted flag, and a DBNull-ID row goes to the
                            ' removal branch.
                            If (Not .ClientInvoiceQueryGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID) Is Nothing AndAlso Not .ClientInvoiceQueryGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID) Is DBNull.Value) Then
                                ' Toggling means a second click on the same stored row sets the
                                ' deleted flag back to False and restores it.
                                .ClientInvoiceQueryGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISDELETED) = Not .ClientInvoiceQueryGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISDELETED)
                            Else
                                ' Rows that have no stored ID are dropped from the grid outright
                                ' rather than marked.
                                .ClientInvoiceQueryGrid.DeleteCurrentRow()
                            End If
                        End If
                        ' The repaint shows the new deleted flag, and the grid is marked dirty so
                        ' the change counts as unsaved.
                        .ClientInvoiceQueryGrid.RepaintCurrentRow()
                        .ClientInvoiceQueryGrid.IsDirty = True
                        ' Calling the change handler directly recomputes the current row's
                        ' validity and refreshes the query permissions, the same as a user edit
                        ' would.
                        ClientInvoiceQueryGrid_GridChanged(.ClientInvoiceQueryGrid, .ClientInvoiceQueryGrid.CurrentRow(False))

                End Select

            End With

        End Sub

#End Region

    End Class

End Namespace
