' Event handlers for a check-in editor screen that react to edits of the SIM, stock location,
' duplicate, reverse-repair, sales order, model and serial fields held in _cfg.Fields. Most
' handlers follow one shape: clear dependent field values, set _cfg.DataBinder.IsDirty, then call
' Main_RefreshControlPermissions and often RefreshState so the screen follows the new values. Some
' handlers hand off to _cfg.CustomMethods and route the shared _cfg.CustomMethodResult: an error
' result is rethrown as a ScreenDataException, and a plain message is shown in an OK box. Every
' handler catches its own exceptions, records them through _cfg.SetAbortAndClose, and in Finally
' passes the screen to MainForm.ScreenCriticalError once the abort flag is set. The Validated
' handlers use HasTextChanged and ResetPrevText so that their work runs once for each real change
' of text.
Namespace SalesOrderLine_CheckIn.Editor
    Partial Public Class BusinessLogic

#Region " SIMs/SDs "


#Region " SIMRecoveredYNAnswerIDComboBox "

        ''' <summary>
        ''' Both HasValue branches set the IMEI text to Nothing, so any change of the SIM-recovered
        ''' answer clears the IMEI, including when the answer itself is cleared.
        ''' </summary>
        Public Sub SIMRecoveredYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue = False Then
                        .SIMIMEINoTextBox.Value = Nothing
                    End If
                    If .SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue = True Then
                        .SIMIMEINoTextBox.Value = Nothing
                    End If
                End With

                ' This is set even when only a dependent field was cleared, so clearing a
                ' dependent field alone still leaves the screen marked as edited.
                _cfg.DataBinder.IsDirty = True

                ' This is called directly rather than raised as an event, so the callee gets
                ' Nothing for both the sender and the event args.
                Main_RefreshControlPermissions(Nothing, Nothing)
                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' ScreenDataException carries ParameterText and UserErrorMessage, which are
                ' forwarded here. Any other exception goes through the one-argument overload.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This check runs whether or not an exception was caught here, so an abort flag
                ' that is already set also leads to the critical-error path.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region


#End Region

#Region " Others "

#Region " StockCageStockLocationNameTextBox "

        ''' <summary>
        ''' Any change to the cage name, including clearing it, empties the layer name, so a layer
        ''' entered for an earlier cage value never carries over.
        ''' </summary>
        Public Sub StockCageStockLocationNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .StockCageStockLocationNameTextBox.Value Is Nothing Then
                        .StockLayerStockLocationNameTextBox.Value = Nothing
                    End If
                    If .StockCageStockLocationNameTextBox.Value IsNot Nothing Then
                        .StockLayerStockLocationNameTextBox.Value = Nothing
                    End If
                End With

                ' Clearing the layer box above can raise its own TextChanged handler, which also
                ' marks the binder dirty and refreshes permissions.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(Nothing, Nothing)
                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " StockLayerStockLocationNameTextBox "

        ''' <summary>
        ''' This handler clears nothing and, unlike the cage handler, does not call RefreshState. It
        ''' only records the edit and refreshes permissions.
        ''' </summary>
        Public Sub StockLayerStockLocationNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(Nothing, Nothing)

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " IsDuplicateCheckInCheckBox "

        ''' <summary>
        ''' The caption and the dependent fields follow the check state. The asset type is cleared
        ''' on every toggle, while the duplicate text is cleared only when the box is unchecked.
        ''' </summary>
        Public Sub IsDuplicateCheckInCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .IsDuplicateCheckInCheckBox.IsChecked = True Then
                        ' The trailing asterisk appears only while the box is checked. For
                        ' example, checked gives "Duplicate Asset?: *" and unchecked gives
                        ' "Duplicate Asset?: ".
                        .DuplicateTextTextBox_Label.Caption = "Duplicate Asset?: *"
                    Else
                        .DuplicateTextTextBox_Label.Caption = "Duplicate Asset?: "
                    End If

                    If .IsDuplicateCheckInCheckBox.IsChecked = False Then
                        .AssetTypeIDComboBox.SelectedValue = Nothing
                    End If
                    If .IsDuplicateCheckInCheckBox.IsChecked = True Then
                        .AssetTypeIDComboBox.SelectedValue = Nothing
                    End If
                    ' Because of this condition, text typed into the duplicate box while it is
                    ' checked is kept until the box is turned off.
                    If .IsDuplicateCheckInCheckBox.IsChecked = False Then
                        .DuplicateTextTextBox.Value = Nothing
                    End If

                End With

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(Nothing, Nothing)
                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region

#Region " LayerCountTextBox "

        ''' <summary>
        ''' This handler uses the same minimal pattern as the layer handler: it marks the binder
        ''' dirty and refreshes permissions, with no RefreshState call.
        ''' </summary>
        Public Sub LayerCountTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(Nothing, Nothing)

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " SuggestedParentStockLocationFullNameTextBox "

        ''' <summary>
        ''' This handler also marks the binder dirty and refreshes permissions without touching
        ''' other fields or calling RefreshState.
        ''' </summary>
        Public Sub SuggestedParentStockLocationFullNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(Nothing, Nothing)

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " IsReverseRepair "

        ''' <summary>
        ''' IsReverseRepair is read as a Boolean on _cfg.Fields, not from a control. This handler
        ''' neither sets IsDirty nor refreshes permissions or state.
        ''' </summary>
        Public Sub IsReverseRepair_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .IsReverseRepair = True Then
                        .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: *"
                    Else
                        .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: "
                    End If
                    ' When the flag is False, the label loses its asterisk and the answer
                    ' selection is removed, so no reverse-repair answer remains once the flag is
                    ' off.
                    If .IsReverseRepair = False Then
                        .ReverseRepairYNAnswerIDComboBox.SelectedValue = Nothing
                    End If
                End With


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " SalesOrderID "

        ''' <summary>
        ''' The consignment client follows the sales order, and this handler does not mark the
        ''' binder dirty or refresh the screen.
        ''' </summary>
        Public Sub SalesOrderID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .SalesOrderID.HasValue Then
                        ' The sales order is fetched by its ID, and its CONSIGNMENTCLIENTID column
                        ' is read as a nullable integer. Any failure of this lookup is caught
                        ' below and aborts the screen.
                        .ConsignmentClientID = Common.Helpers.APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(Common.DAL.Silos.SalesOrder.Fields.CONSIGNMENTCLIENTID, True)
                    Else
                        ' With no sales order ID, the client ID is cleared so that it never keeps
                        ' the value from a previous order.
                        .ConsignmentClientID = Nothing
                    End If

                End With


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#End Region

#Region " AssetModelIDComboBox/parent "


#Region " AssetModelIDComboBox "

        ''' <summary>
        ''' The module serial is cleared on any change of model. The cage, layer, layer count and
        ''' suggested parent fields are cleared only when the model selection becomes empty.
        ''' </summary>
        Public Sub AssetModelIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields
                    If .AssetModelIDComboBox.SelectedValue.HasValue = False Then
                        .ModuleSerialNoTextBox.Value = Nothing
                    End If
                    If .AssetModelIDComboBox.SelectedValue.HasValue = True Then
                        .ModuleSerialNoTextBox.Value = Nothing
                    End If

                    If .AssetModelIDComboBox.SelectedValue.HasValue = False Then
                        ' Clearing the cage name here can also raise its TextChanged handler,
                        ' which clears the layer name as well.
                        .StockCageStockLocationNameTextBox.Value = Nothing
                    End If

                    If .AssetModelIDComboBox.SelectedValue.HasValue = False Then
                        .StockLayerStockLocationNameTextBox.Value = Nothing
                    End If
                    If .AssetModelIDComboBox.SelectedValue.HasValue = False Then
                        .LayerCountTextBox.Value = Nothing
                    End If
                    If .AssetModelIDComboBox.SelectedValue.HasValue = False Then
                        .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                    End If
                End With

                ' The dirty flag and both refreshes come before SetServiceContractID, so that
                ' custom method runs after the screen has been refreshed for the new model.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(Nothing, Nothing)
                RefreshState()

                ' The result is kept on _cfg.CustomMethodResult, which each custom-method call in
                ' this class overwrites.
                _cfg.CustomMethodResult = _cfg.CustomMethods.
                    SetServiceContractID(sender, e)

                If _cfg.CustomMethodResult.IsScreenDataException Then
                    ' Turning an error result into an exception sends control to the catch below,
                    ' so a failure ends the screen instead of only showing a message.
                    Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)

                ElseIf _cfg.CustomMethodResult.HasMessage Then
                    ' A result that carries a message but no error is shown in an OK box, and the
                    ' handler then finishes normally.
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End If


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#End Region


#Region " DuplicateTextTextBox "

        ''' <summary>
        ''' Validated fires when focus leaves the box. Because of the HasTextChanged gate,
        ''' SetAssetMatchTypeID runs only when the text differs from the text recorded at the last
        ''' ResetPrevText.
        ''' </summary>
        Public Sub DuplicateTextTextBox_Validated(ByVal sender As Object, _
        ByVal e As System.EventArgs)

            Try

                With _cfg.Fields
                    ' For example, typing a value and leaving the box runs the custom method, but
                    ' returning and leaving again without an edit skips it. An error result throws
                    ' before ResetPrevText, so the text stays marked as changed.
                    If .DuplicateTextTextBox.HasTextChanged Then

                        _cfg.CustomMethodResult = _cfg.CustomMethods.
                            SetAssetMatchTypeID(sender, e)

                        If _cfg.CustomMethodResult.IsScreenDataException Then
                            Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)

                        ElseIf _cfg.CustomMethodResult.HasMessage Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                        End If

                        ' we've been through this code, save changes
                        .DuplicateTextTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region


#Region " ManufacturerSerialNoTextBox "

        ''' <summary>
        ''' This handler only resets the change tracker. It calls no custom method, sets no dirty
        ''' flag and refreshes nothing.
        ''' </summary>
        Public Sub ManufacturerSerialNoTextBox_Validated(ByVal sender As Object, _
        ByVal e As System.EventArgs)

            Try

                With _cfg.Fields
                    If .ManufacturerSerialNoTextBox.HasTextChanged Then

                        ' we've been through this code, save changes
                        .ManufacturerSerialNoTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " AssetSerialNoTextBox "

        ''' <summary>
        ''' This handler follows the duplicate-text pattern but hands the changed serial to
        ''' CustomMethods.AssetSerialNoTextBox_Validated.
        ''' </summary>
        Public Sub AssetSerialNoTextBox_Validated(ByVal sender As Object, _
        ByVal e As System.EventArgs)

            Try

                With _cfg.Fields
                    If .AssetSerialNoTextBox.HasTextChanged Then

                        _cfg.CustomMethodResult = _cfg.CustomMethods.
                            AssetSerialNoTextBox_Validated(sender, e)

                        ' An error result is rethrown before the tracker is reset, and the catch
                        ' below then aborts the screen.
                        If _cfg.CustomMethodResult.IsScreenDataException Then
                            Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)

                        ElseIf _cfg.CustomMethodResult.HasMessage Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                        End If

                        ' we've been through this code, save changes
                        .AssetSerialNoTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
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
