' Handles the button clicks, tab changes and keyboard shortcuts of the dispatch order details
' screen, all through the Configuration object given to the constructor. Handlers read the current
' order ID and filter selections from _cfg.Fields. They then open other screens or dialogs through
' App.MainForm, build PDF or Excel reports through ReportHelper, or hand work to hooks on
' _cfg.CustomMethods. After the dialogs that can change data, the screen is refreshed only when
' the data binder holds no unsaved edits. Two toggle buttons choose their action from a pair of
' flags, and errors are logged through MainForm and shown in message boxes. KeyDown maps function
' keys and Alt shortcuts to the save and cancel buttons of the selected tab, and closes the screen
' on unhandled errors.
Imports GALROREN.Main.Screens.FileRef.Editor
Imports GALROREN.Main.Screens.Movement.List
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace DispatchOrder.Details
    Partial Public Class BusinessLogic

#Region " Declarations "

        ''' <summary>
        ''' Every handler works through this configuration: fields, data binder, custom method
        ''' hooks, the screen and Refresh. It is set once in the constructor and is read-only, so it
        ''' cannot be swapped later.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Private _currentState As State

        ''' <summary>
        ''' Gives read-only access to _currentState within the assembly. There is no setter, so only
        ''' this class can change the value.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Only stores the configuration. The handlers assume its Fields, DataBinder and
        ''' CustomMethods are ready by the time any event fires.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Reloads the screen on every tab switch so the newly shown tab has current data. It calls
        ''' Refresh without the IsDirty check that the dialog handlers use.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            _cfg.Refresh()
        End Sub

#End Region

#Region " Buttons "

        ''' <summary>
        ''' Runs in three stages: a pre-navigation hook that can veto the action, the file reference
        ''' editor dialog, and a post-navigation hook that receives the dialog's returned fields.
        ''' Each stage can end the click early.
        ''' </summary>
        Public Sub ADDFILEREFBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' The hook's result is stored on _cfg.CustomMethodResult. If Success is False
                    ' the dialog never opens, and a message appears only when the result carries
                    ' one.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ADDFILEREFBUTTON_PRENAV(sender, e)
                    If _cfg.CustomMethodResult.Success = False Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    ' Any exception from the hook is logged with the method name and ends the
                    ' click silently, so no dialog opens after a failed pre-check.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "ADDFILEREFBUTTON_Click")
                    Exit Sub
                End Try

                ' The suggested file name is "Dispatch Oder", then the order number text, then the
                ' system time formatted yyyy-MM-dd-HH-mm-ss. Two files added to the same order in
                ' different seconds therefore get different names. The client comes from the
                ' consignment client combo, and the subtype is always the dispatch order file
                ' subtype.
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.FileRef.Editor.Configuration), New GALROREN.Main.Screens.FileRef.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ConsignmentClientIDComboBox.SelectedValue, .FileName = $"Dispatch Oder {_cfg.Fields.DispatchOrderNoTextTextBox.Value} - {Common.Helpers.APSV.SysDateTime:yyyy-MM-dd-HH-mm-ss}", .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.DispatchOrderFile), .SourceFilePath = _cfg.Fields.SourceFilePath})

                ' On Cancel the post hook is skipped, so it only ever sees fields from a confirmed
                ' dialog.
                If screenResult.Result = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If

                Try
                    ' Unlike the pre hook, Success is not checked here; only a message, if
                    ' present, is shown to the user.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ADDFILEREFBUTTON_POSTNAV(sender, e, screenResult.Fields)

                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "ADDFILEREFBUTTON_Click")
                    Exit Sub
                End Try

            End With
        End Sub
        ''' <summary>
        ''' Opens the dispatch approval screen for this order, passing both the consignment and the
        ''' owner client. OpenScreen returns no result here, so no refresh follows.
        ''' </summary>
        Public Sub EDITSALESORDERLINE_DISPATCHAPPROVALBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLine_DispatchApproval.Details.Configuration), New GALROREN.Main.Screens.SalesOrderLine_DispatchApproval.Details.SpawnParameters With {.ConsignmentClientID = _cfg.Fields.ConsignmentClientIDComboBox.SelectedValue, .DispatchOrderID = _cfg.Fields.DispatchOrderID, .OwnerClientID = _cfg.Fields.OwnerClientIDComboBox.SelectedValue})
            End With
        End Sub
        ''' <summary>
        ''' Same as the approval screen, but with no owner client: only the consignment client and
        ''' the order ID are passed.
        ''' </summary>
        Public Sub EDITSALESORDERLINE_UNDODISPATCHAPPROVALBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval.Details.Configuration), New GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval.Details.SpawnParameters With {.ConsignmentClientID = _cfg.Fields.ConsignmentClientIDComboBox.SelectedValue, .DispatchOrderID = _cfg.Fields.DispatchOrderID})
            End With
        End Sub
        ''' <summary>
        ''' Opens the processing screen scoped only by this order's ID.
        ''' </summary>
        Public Sub EDITDISPATCHORDER_PROCESSINGBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrder_Processing.Details.Configuration), New GALROREN.Main.Screens.DispatchOrder_Processing.Details.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID})
            End With
        End Sub
        ''' <summary>
        ''' Lists movements where this order is the chargeable dispatch order, limited to the Moved
        ''' movement type.
        ''' </summary>
        Public Sub MAIN_VIEWMOVEMENTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Movement.List.Configuration), New GALROREN.Main.Screens.Movement.List.SpawnParameters With {.ChargeableDispatchOrderID = _cfg.Fields.DispatchOrderID, .MovementTypeID = CInt(Common.DAL.Constants.Enums.MovementType.Moved)})
            End With
        End Sub
        ''' <summary>
        ''' Edits whichever address is selected in the dispatch-to combo, then applies the same
        ''' refresh rule as the other editor dialogs.
        ''' </summary>
        Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.Address.Editor.Configuration), New GALROREN.Main.Screens.Address.Editor.SpawnParameters With {.AddressID = _cfg.Fields.DispatchToAddressIDComboBox.SelectedValue})
                ' Refreshes only when this screen has no unsaved edits, so a reload does not
                ' replace pending changes. The dialog must also have ended other than Cancel, or
                ' reported row-version validation. Saved dialog with a clean screen: refresh.
                ' Cancelled dialog without the flag: no refresh. Dirty screen: never.
                If _cfg.DataBinder.IsDirty = False AndAlso (screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation) Then _cfg.Refresh()
            End With
        End Sub
        ''' <summary>
        ''' Adds an asset type line to this order, then reloads under the same IsDirty and result
        ''' rule.
        ''' </summary>
        Public Sub MAIN_ADDDISPATCHORDERASSETTYPEBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.DispatchOrderAssetType.Editor.Configuration), New GALROREN.Main.Screens.DispatchOrderAssetType.Editor.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID})
                If _cfg.DataBinder.IsDirty = False AndAlso (screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation) Then _cfg.Refresh()
            End With
        End Sub
        ''' <summary>
        ''' Runs the Excel import dialog for this order. If it is confirmed and returns an order ID,
        ''' the import details screen opens for the returned ID rather than the current one.
        ''' </summary>
        Public Sub SALESORDERLINE_EDITEXCELIMPORT_DISPATCHORDERBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ExcelImport_DispatchOrder.Editor.Configuration), New GALROREN.Main.Screens.ExcelImport_DispatchOrder.Editor.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID})

                ' The cast is done before the Cancel check, but the returned fields are read only
                ' after it.
                Dim returnFields As GALROREN.Main.Screens.ExcelImport_DispatchOrder.Editor.Fields = CType(screenResult.Fields, GALROREN.Main.Screens.ExcelImport_DispatchOrder.Editor.Fields)

                If screenResult.Result <> DialogResult.Cancel Then

                    ' If the dialog returns no order ID, nothing further opens even after a
                    ' confirmed dialog.
                    If returnFields.DispatchOrderID.HasValue Then
                        MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrderImport.Details.Configuration), New GALROREN.Main.Screens.DispatchOrderImport.Details.SpawnParameters With {.DispatchOrderID = returnFields.DispatchOrderID})
                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' Goes straight to the import details for the current order, with no import dialog first.
        ''' </summary>
        Public Sub SALESORDERLINE_EDITDISPATCHORDERIMPORTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrderImport.Details.Configuration), New GALROREN.Main.Screens.DispatchOrderImport.Details.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID})
            End With
        End Sub

        ''' <summary>
        ''' Mirrors the Excel import flow for undoing dispatch approval: dialog first, then the undo
        ''' import details screen for the returned order ID.
        ''' </summary>
        Public Sub SALESORDERLINE_EDITEXCELIMPORT_UNDODISPATCHAPPROVALBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.Configuration), New GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID})

                Dim returnFields As GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.Fields = CType(screenResult.Fields, GALROREN.Main.Screens.ExcelImport_UndoDispatchApproval.Editor.Fields)

                If screenResult.Result <> DialogResult.Cancel Then

                    If returnFields.DispatchOrderID.HasValue Then
                        MainForm.OpenScreen(GetType(GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.Configuration), New GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.SpawnParameters With {.DispatchOrderID = returnFields.DispatchOrderID})
                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' Opens the undo dispatch approval import details for the current order directly.
        ''' </summary>
        Public Sub SALESORDERLINE_EDITUNDODISPATCHAPPROVALIMPORTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.Configuration), New GALROREN.Main.Screens.UndoDispatchApprovalImport.Details.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID})
            End With
        End Sub

        ''' <summary>
        ''' Adds a dispatch pallet using the location chosen in the pallet tab's location filter.
        ''' The screen then reloads under the usual IsDirty and result rule.
        ''' </summary>
        Public Sub STOCKLOCATION_DISPATCHPALLET_ADDSTOCKLOCATION_DISPATCHPALLETBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Editor.Configuration), New GALROREN.Main.Screens.StockLocation_DispatchPallet.Editor.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID, .LocationID = _cfg.Fields.StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue})
                If _cfg.DataBinder.IsDirty = False AndAlso (screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation) Then _cfg.Refresh()
            End With
        End Sub
        ''' <summary>
        ''' A toggle button: exactly one of the two flags must be set. BoolCount's result works as
        ''' the number of set flags, as the messages show. IsNotComplete True with IsComplete False
        ''' gives 1, so the order is completed. The reverse undoes completion. Both false gives 0,
        ''' and both true gives more than 1; either way an error is logged and shown.
        ''' </summary>
        Public Sub DispatchOrder_CompleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                ' Both flags are read once into locals, so every later check in this handler sees
                ' the same pair of values.
                Dim IsNotCompleteValue As Boolean = .IsNotComplete.Value

                Dim IsCompleteValue As Boolean = .IsComplete.Value

                Select Case Common.Helpers.GeneralHelpers.BoolCount(IsNotCompleteValue, IsCompleteValue)
                    Case 1
                        If IsNotCompleteValue = True Then
                            _cfg.BusinessLogic.DispatchOrder_Complete()
                        End If

                        ' Both Ifs are evaluated, but a count of 1 means only one flag is true, so
                        ' at most one action runs.
                        If IsCompleteValue = True Then
                            _cfg.BusinessLogic.DispatchOrder_UnComplete()
                        End If

                    ' BoolCount is called again to choose the text. With two flags only 0 or 2
                    ' reach here, so errorMessage is always set before it is logged and shown.
                    Case Else
                        Dim errorMessage As String = String.Empty
                        If Common.Helpers.GeneralHelpers.BoolCount(IsNotCompleteValue, IsCompleteValue) = 0 Then errorMessage = "There is no valid action for this button"
                        If Common.Helpers.GeneralHelpers.BoolCount(IsNotCompleteValue, IsCompleteValue) > 1 Then errorMessage = "There is more than one valid action for this button"
                        MainForm.LogScreenRuntimeError(errorMessage, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "DispatchOrder_CompleteButton_Click")
                        MessageBoxHelper.ShowOK(errorMessage)
                End Select
            End With
        End Sub
        Public Sub DispatchOrder_CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Cancels the order straight away; this handler asks for no confirmation.
                _cfg.BusinessLogic.DispatchOrder_Cancel()
            End With
        End Sub
        Public Sub ExportDispatchOrderReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' Builds the custom dispatch order report from the current order ID and opens
                    ' it as PDF.
                    Dim reportHelper = New ReportHelper(New GALROREN.Common.Reports.DispatchOrder.Custom.Report(.DispatchOrderID.Value))

                    ' OpenAsPDF reports failure through its return value and ErrorMessage, not by
                    ' throwing, so both kinds of failure reach the user.
                    If Not reportHelper.OpenAsPDF() Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "ExportDispatchOrderReportButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "ExportDispatchOrderReportButton_Click")
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub
        ''' <summary>
        ''' Same toggle pattern as the Complete button. Not-available marks the order available to
        ''' process, available undoes it, and a count other than 1 is logged and shown as an error.
        ''' </summary>
        Public Sub Main_EditDispatchOrder_AvailableToProcessButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Dim IsNotAvailableToProcessValue As Boolean = .IsNotAvailableToProcess.Value

                Dim IsAvailableToProcessValue As Boolean = .IsAvailableToProcess.Value

                ' Example: IsNotAvailableToProcess True with IsAvailableToProcess False gives a
                ' count of 1, so DispatchOrder_AvailableToProcess runs.
                Select Case Common.Helpers.GeneralHelpers.BoolCount(IsNotAvailableToProcessValue, IsAvailableToProcessValue)
                    Case 1
                        If IsNotAvailableToProcessValue = True Then
                            _cfg.BusinessLogic.DispatchOrder_AvailableToProcess()
                        End If

                        If IsAvailableToProcessValue = True Then
                            _cfg.BusinessLogic.UndoDispatchOrder_AvailableToProcess()
                        End If

                    Case Else
                        Dim errorMessage As String = String.Empty
                        If Common.Helpers.GeneralHelpers.BoolCount(IsNotAvailableToProcessValue, IsAvailableToProcessValue) = 0 Then errorMessage = "There is no valid action for this button"
                        If Common.Helpers.GeneralHelpers.BoolCount(IsNotAvailableToProcessValue, IsAvailableToProcessValue) > 1 Then errorMessage = "There is more than one valid action for this button"
                        MainForm.LogScreenRuntimeError(errorMessage, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "Main_EditDispatchOrder_AvailableToProcessButton_Click")
                        MessageBoxHelper.ShowOK(errorMessage)
                End Select
            End With
        End Sub
        Public Sub SalesOrderLine_ExportDispatchOrder_AssetButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' Exports assets to Excel under a title built from the order number. For
                    ' example, number text 1234 gives "Dispatch Order - 1234 - Assets". The
                    ' approved status, asset type and asset model filters are passed in, so the
                    ' export follows the grid's current filters.
                    Dim reportHelper = New ReportHelper(New GALROREN.Common.Reports.DispatchOrder_Asset.Excel.Report($"Dispatch Order - {_cfg.Fields.DispatchOrderNoTextTextBox.Value} - Assets", .SalesOrderLine_DispatchApprovedStatusIDFilterComboBox.SelectedValue, .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue, .DispatchOrderID, .SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue))
                    If Not reportHelper.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "SalesOrderLine_ExportDispatchOrder_AssetButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "SalesOrderLine_ExportDispatchOrder_AssetButton_Click")
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub
        Public Sub DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' Exports stock cages for this order, filtered by the selected location and
                    ' the current-asset checkbox. The title follows the same "Dispatch Order -
                    ' number - ..." pattern.
                    Dim reportHelper = New ReportHelper(New GALROREN.Common.Reports.DispatchOrderStockLocation_StockCage.Excel.Report($"Dispatch Order - {_cfg.Fields.DispatchOrderNoTextTextBox.Value} - Stock Cages", .DispatchOrderID, .DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue, .DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox.IsChecked.Value))
                    If Not reportHelper.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton_Click")
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub
        Public Sub StockLocation_DispatchPallet_PrintAllLabelsButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' Label printing is left entirely to the custom hook. Its Success is ignored,
                    ' and only a message, if present, is shown.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocation_DispatchPallet_PrintAllLabelsButton_Click(sender, e)

                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    ' An exception is logged but not shown, so a failed print shows the user no
                    ' message.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "StockLocation_DispatchPallet_PrintAllLabelsButton_Click")
                    Exit Sub
                End Try
            End With
        End Sub

        Public Sub StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' Exports dispatch pallets for this order, limited by the pallet tab's
                    ' location and dispatch load filters.
                    Dim reportHelper = New ReportHelper(New GALROREN.Common.Reports.DispatchOrder_DispatchPallet.Excel.Report(.DispatchOrderID, .StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue, .StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox.SelectedValue))

                    If Not reportHelper.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton_Click")
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub

#End Region

#Region " KeyDown "

        ''' <summary>
        ''' F7 and F8 move focus from the active control through SelectNextControl, passing False
        ''' and True respectively. F12 and F11 only focus the save or cancel button of the selected
        ''' tab. Alt+S and Alt+C also run the matching handler, but only with Write permission on
        ''' that button.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try

                With _cfg
                    ' The branches form one ElseIf chain, so the first match wins. Alt+F12 is
                    ' handled as plain F12, for example.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        ' Tabs are matched by name; only "Main" and "DispatchOrderFile" have
                        ' buttons, and any other tab makes the key do nothing.
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()

                        If .Fields.Tabs.SelectedTab = "DispatchOrderFile" Then _cfg.Fields.DispatchOrderFileSaveButton.Select()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Permission and tab must both match. Selecting the button first moves
                        ' focus off the current editor before the save handler runs.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            ' The save handler is called directly with Nothing for sender and e,
                            ' so it must not rely on either.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                        If .Fields.DispatchOrderFileSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = "DispatchOrderFile" Then
                            .Fields.DispatchOrderFileSaveButton.Select()
                            .BusinessLogic.DispatchOrderFileSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()

                        If .Fields.Tabs.SelectedTab = "DispatchOrderFile" Then _cfg.Fields.DispatchOrderFileCancelButton.Select()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            ' Both tabs' cancel shortcuts end in the same CancelButton_Click; only
                            ' the button that gets focus differs.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                        If .Fields.DispatchOrderFileCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = "DispatchOrderFile" Then
                            .Fields.DispatchOrderFileCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message to
                ' SetAbortAndClose. Other exceptions pass only the exception.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally
                ' Finally also runs when no exception occurred, so ScreenCriticalError fires
                ' whenever IsAbortAndClose is set at this point, not only after the catches above.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

    End Class

End Namespace
