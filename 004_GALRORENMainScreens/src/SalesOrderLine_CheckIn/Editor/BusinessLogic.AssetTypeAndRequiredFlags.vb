' Event handlers for the sales order line check-in editor that keep labels, lookups and dependent
' fields in step with the record in _cfg.Fields. Flag handlers add or remove a trailing " *" on
' field labels to mark fields as required. The service contract and asset type handlers look up
' flags and names through APSV.DataLayer. The asset serial and asset type handlers clear dependent
' inputs, mark the binder dirty and refresh control permissions. Every handler shares one error
' shape: exceptions are recorded on _cfg through SetAbortAndClose, and the Finally block hands
' control to MainForm.ScreenCriticalError whenever the abort flag is set.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Forms
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_CheckIn.Editor

    Partial Public Class BusinessLogic

#Region "Actions"

        ''' <summary>
        ''' Runs when the year-of-manufacture required flag changes and only rewrites the label
        ''' caption: "Year of Manufacture: *" when the flag is True, otherwise no asterisk. The
        ''' combo's value is left as it is.
        ''' </summary>
        Public Sub IsManufactureYearReq_TextChanged(sender As Object, e As EventArgs)

            ' A ScreenDataException passes its message, parameter text and user error message on
            ' to SetAbortAndClose, while any other exception passes only itself. The Finally block
            ' tests the flag on _cfg rather than whether this handler caught something, so an
            ' abort flag already set elsewhere also leads to ScreenCriticalError here.
            Try
                With _cfg.Fields
                    If .IsManufactureYearReq = True Then
                        .ManufactureYearComboBox_Label.Caption = "Year of Manufacture: *"
                    Else
                        .ManufactureYearComboBox_Label.Caption = "Year of Manufacture: "
                    End If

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
        ''' Works like the year handler, for the module serial number label.
        ''' </summary>
        Public Sub IsModuleSerialNoReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If .IsModuleSerialNoReq = True Then
                        .ModuleSerialNoTextBox_Label.Caption = "Module Serial No: *"
                    Else
                        .ModuleSerialNoTextBox_Label.Caption = "Module Serial No: "
                    End If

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
        ''' Works like the year handler, for the caps-replaced label.
        ''' </summary>
        Public Sub IsNoOfCapsReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If .IsNoOfCapsReq = True Then
                        .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: *"
                    Else
                        .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: "
                    End If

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
        ''' Updates the caption like the other flag handlers and, in addition, drops the Yes/No
        ''' answer when the repair is no longer required.
        ''' </summary>
        Public Sub IsRepairAtCheckInReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If .IsRepairAtCheckInReq = True Then
                        .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: *"
                    Else
                        .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: "
                    End If

                    ' When the flag is False, a previously chosen answer is cleared so no stale
                    ' value stays behind. When it is True, the current selection is kept.
                    If .IsRepairAtCheckInReq = False Then
                        .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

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
        ''' Derives two values from the selected service contract. Each one fetches the contract
        ''' with ServiceContract.Get on the same ID. With no contract, IsRepatriation falls back to
        ''' False and the full name box is emptied.
        ''' </summary>
        Public Sub ServiceContractID_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    ' IsRepatriation
                    If .ServiceContractID IsNot Nothing Then
                        ' Reads the ISREPATRIATION column of the fetched contract as a Boolean.
                        .IsRepatriation = APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of Boolean)(DAL.Silos.ServiceContract.Fields.ISREPATRIATION)
                    Else
                        .IsRepatriation = False
                    End If

                    ' ServiceContractFullNameTextBox
                    If .ServiceContractID IsNot Nothing Then
                        ' Fills the read-only name box from SERVICECONTRACTFULLNAME, for example
                        ' showing the contract's full name as soon as its ID is picked.
                        .ServiceContractFullNameTextBox.Value = APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of String)(DAL.Silos.ServiceContract.Fields.SERVICECONTRACTFULLNAME)
                    Else
                        .ServiceContractFullNameTextBox.Value = Nothing
                    End If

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
        ''' Updates the SIM caption like the other flag handlers. Unlike them, it then calls
        ''' RefreshState, so screen state that depends on this flag is recalculated straight away.
        ''' </summary>
        Public Sub IsSIMRecoveredReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If .IsSIMRecoveredReq Then
                        .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: *"
                    Else
                        .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: "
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
        ''' A single flag drives two labels: both the stock cage and the layer captions get or lose
        ''' the asterisk together.
        ''' </summary>
        Public Sub IsStockCageAndLayerReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If .IsStockCageAndLayerReq = True Then
                        .StockCageStockLocationNameTextBox_Label.Caption = "Stock Cage Ref: *"
                    Else
                        .StockCageStockLocationNameTextBox_Label.Caption = "Stock Cage Ref: "
                    End If
                    If .IsStockCageAndLayerReq = True Then
                        .StockLayerStockLocationNameTextBox_Label.Caption = "Layer: *"
                    Else
                        .StockLayerStockLocationNameTextBox_Label.Caption = "Layer: "
                    End If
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
        ''' Any edit to the asset serial number, whether it empties the box or changes its text,
        ''' leaves the asset type unselected.
        ''' </summary>
        Public Sub AssetSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If .AssetSerialNoTextBox.Value Is Nothing Then
                        .AssetTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .AssetSerialNoTextBox.Value IsNot Nothing Then
                        .AssetTypeIDComboBox.SelectedValue = Nothing
                    End If

                    ' Marks the binder dirty so the change counts as unsaved. The permission
                    ' refresh then recalculates which controls are editable for the new values.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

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
        ''' Cascade for a change of asset type. It resets the model list and the fields that depend
        ''' on the type, reloads the type flags, and then refreshes dirty state, permissions, screen
        ''' state and the custom hook, in that order.
        ''' </summary>
        Public Sub AssetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    ' AssetModelIDComboBox: Asset Type (Parent Field AssetTypeID) 
                    .AssetModelIDComboBox.SelectedValue = Nothing
                    ' With a type chosen, the model combo becomes required or editable and is
                    ' refilled from AssetModel_InclUnknown for that type. A failed load throws a
                    ' ScreenDataException, which ends in the abort path below.
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.RequiredOrEditable
                        SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(.AssetTypeIDComboBox.SelectedValue, True)
                        If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then
                            Throw New ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM, False)
                        End If
                        ' Events are suppressed while the combo is refilled, so loading its items
                        ' does not fire change handlers partway through the load.
                        WFSV.IsSuppressEvents = True
                        .AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELID, DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' With no type selected, the model combo is made non-editable.
                        .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NonEditable
                    End If
                    ' Clears the model selection again after the refill, so the freshly loaded
                    ' list starts with nothing chosen in either branch.
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .AssetModelIDComboBox.SelectedValue = Nothing
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then .AssetModelIDComboBox.SelectedValue = Nothing

                    ' Some fields are cleared only when the type becomes empty, while others are
                    ' cleared on every change. For example, switching from one type to another
                    ' keeps badge, label client, manufacturer, year, layer count and suggested
                    ' parent. It empties manufacturer serial, module serial, caps, stock cage and
                    ' layer.
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .BadgeClientIDComboBox.SelectedValue = Nothing
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .LabelClientIDComboBox.SelectedValue = Nothing

                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .ManufacturerIDComboBox.SelectedValue = Nothing
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .ManufacturerSerialNoTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then .ManufacturerSerialNoTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .ManufactureYearComboBox.SelectedValue = Nothing
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .ModuleSerialNoTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then .ModuleSerialNoTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .NoOfCapsTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then .NoOfCapsTextBox.Value = Nothing

                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .StockCageStockLocationNameTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then .StockCageStockLocationNameTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .StockLayerStockLocationNameTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then .StockLayerStockLocationNameTextBox.Value = Nothing
                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .LayerCountTextBox.Value = Nothing

                    If .AssetTypeIDComboBox.SelectedValue Is Nothing Then .SuggestedParentStockLocationFullNameTextBox.Value = Nothing

                    ' IsGasRegulator
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
                        ' Reads ISGASREGULATOR for the selected type, and uses False when no type
                        ' is selected.
                        .IsGasRegulator = APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.AssetType.Fields.ISGASREGULATOR)
                    Else
                        .IsGasRegulator = False
                    End If

                    ' IsReverseRepair
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
                        ' Reads ISREVERSEREPAIR the same way and then calls
                        ' IsReverseRepair_TextChanged directly. That handler's logic therefore
                        ' runs with the new value before permissions and state are refreshed.
                        .IsReverseRepair = APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.AssetType.Fields.ISREVERSEREPAIR)
                    Else
                        .IsReverseRepair = False
                    End If
                    IsReverseRepair_TextChanged(sender, e)

                    ' Dirty flag, permissions and RefreshState all run before the custom hook, so
                    ' custom code sees the screen already updated for the new type.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                    RefreshState()

                    ' this is where you add special code to handle populated stock locations
                    _cfg.CustomMethodResult = _cfg.CustomMethods.AssetTypeIDComboBox_SelectedValueChanged(sender, e)
                    ' An exception result from the custom method is rethrown into the abort path,
                    ' and no message is shown in that case. Otherwise, any user message is shown
                    ' in an OK box.
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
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

    End Class

End Namespace
