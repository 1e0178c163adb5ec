' Runs the detail screen that checks in delivery pallets for a consignment sales order.
' PostRefresh looks up the pallet named in the filter text box, copies its flags and IDs into the
' shared _cfg.Fields, and sets the captions of the mode buttons from those flags. The click
' handlers read those same fields, so they depend on an earlier PostRefresh having filled them.
' They write changes through data layer procedures and then call _cfg.Refresh. KeyDown highlights
' the button whose caption names the pressed function key.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn
Imports GALROREN.Common.DAL.Silos.SalesOrderMode_Update
Imports GALROREN.Common.DAL.Silos.StockLocation_SimpleList
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.SalesOrder_CalcTotals
Imports GALROREN.Common.DAL.Silos.SalesOrder
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_CheckIn.Details
    ''' <summary>
    ''' Screen-specific handlers added to the base custom methods; every member works on the one
    ''' configuration passed to the constructor.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Configuration supplied at construction. Each method reads and writes its Fields and
        ''' calls its Refresh, so the methods share state only through this object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Performs a detail screen custom method named "PostRefresh".
        ''' </summary>
        ''' <returns>The result of the custom method.</returns>
        Friend Function PostRefresh() As ICustomMethodResult

            ' Get a reference to the fields object for convenience.
            With _cfg.Fields

                '  Update Check In Button Caption
                Dim result As GALROREN.Common.DAL.Framework.CacheItem
                ' Looks up the pallet by the filter text alone; the first and third arguments are
                ' left as Nothing.
                result = APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Get(Nothing, CStr(.DeliveryPalletStockLocationNameFilterTextBox.Value), Nothing)

                ' A failed lookup returns before any field or caption changes, so the screen keeps
                ' the values from the previous refresh.
                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                ' Fields are copied only when exactly one row comes back. Zero rows or several
                ' rows both take the Else branch and clear the state.
                If result.IsSingleRow Then
                    .IsActive = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISACTIVE)
                    .IsDeliveryPalletCheckedIn = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISDELIVERYPALLETCHECKEDIN)
                    .IsSalesOrderCheckedIn = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISSALESORDERCHECKEDIN)
                    .IsTriageCheckInAndProcess = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISTRIAGECHECKINANDPROCESS)
                    .IsDisposalCheckInAndDestroy = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISDISPOSALCHECKINANDDESTROY)
                    .IsNotCheckInPhotoReq = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISNOTCHECKINPHOTOREQ)
                    .IsGasRegulatorCheckIn = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISGASREGULATORCHECKIN)
                    ' Read as Integer? so a null column stays Nothing; the caption and warning
                    ' checks below test this value with IsNot Nothing.
                    .DeliveryPalletStockLocationID = result.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.DELIVERYPALLETSTOCKLOCATIONID)

                    .SalesOrderID = result.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.SALESORDERID)
                    .ConsignmentClientName = result.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.CONSIGNMENTCLIENTNAME)
                    .IsDifferentDeliveryPalletLocation = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.ISDIFFERENTDELIVERYPALLETLOCATION)

                    .HasNoUserDefaultLocation = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.HASNOUSERDEFAULTLOCATION)

                    ' With filter text A and client name B, the subtitle becomes "A - B".
                    .HeaderPanelSubTitleLabel.Caption = .DeliveryPalletStockLocationNameFilterTextBox.Value + " - " + .ConsignmentClientName
                Else
                    ' ConsignmentClientName and HasNoUserDefaultLocation are not reset here, so
                    ' they keep whatever values they last had.
                    .IsActive = False
                    .IsDeliveryPalletCheckedIn = False
                    .IsSalesOrderCheckedIn = False
                    .IsTriageCheckInAndProcess = False
                    .IsDisposalCheckInAndDestroy = False
                    .IsNotCheckInPhotoReq = False
                    .IsGasRegulatorCheckIn = False
                    .DeliveryPalletStockLocationID = Nothing
                    .SalesOrderID = Nothing
                    .IsDifferentDeliveryPalletLocation = False
                    .HeaderPanelSubTitleLabel.Caption = Nothing

                End If

                ' The undo caption shows only when a pallet was found and its active flag is
                ' False. The click handler passes the inverse of that flag, so the caption matches
                ' the direction of the next toggle. The & marks the mnemonic letter.
                If .DeliveryPalletStockLocationID IsNot Nothing AndAlso Not .IsActive Then
                    .StockLocation_DeliveryPalletCheckInButton.Caption = "Undo Pallet C&ompletion"
                Else
                    .StockLocation_DeliveryPalletCheckInButton.ResetCaption()
                End If
                ' Each mode button shows its ON/OFF text only while its flag is set; otherwise
                ' ResetCaption restores the default. The function key in each caption matches a
                ' case in KeyDown.
                If .IsTriageCheckInAndProcess Then
                    .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.Caption = "Auto &Process: ON (F3)"
                Else
                    .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ResetCaption()
                End If
                If .IsDisposalCheckInAndDestroy Then
                    .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.Caption = "Auto &Destroy: ON (F6)"
                Else
                    .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ResetCaption()
                End If
                ' The flag is a negative: True means no check-in photo is required, so the caption
                ' reads OFF.
                If .IsNotCheckInPhotoReq Then
                    .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.Caption = "Check &In Photo: OFF (F9)"
                Else
                    .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ResetCaption()
                End If
                If .IsGasRegulatorCheckIn Then
                    .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.Caption = "Gas Regulator Check In: ON (F10)"
                Else
                    .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ResetCaption()
                End If

                ' This flag can only be True after the single-row branch, because the Else branch
                ' sets it False. That makes Rows(0) in the message safe to read here.
                If .IsDifferentDeliveryPalletLocation Then
                    MessageBoxHelper.ShowOK(
                        $"{.DeliveryPalletStockLocationNameFilterTextBox.Value} is not at {result.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.USERDEFAULTLOCATIONNAME)}",
                        False)
                    ' Clearing the filter and hiding the content stops the user from working on a
                    ' pallet at another location.
                    .DeliveryPalletStockLocationNameFilterTextBox.Value = Nothing
                    _cfg.IsContentShowing = False
                End If
                ' This check is independent of the one above, so both messages can appear in the
                ' same refresh.
                If .DeliveryPalletStockLocationID IsNot Nothing _
                    AndAlso .HasNoUserDefaultLocation Then
                    MessageBoxHelper.ShowOK("Please select a Default Location in User Options before selecting a Delivery Pallet", False)
                    .DeliveryPalletStockLocationNameFilterTextBox.Value = Nothing
                    _cfg.IsContentShowing = False
                End If
                Return New CustomMethodSuccess
            End With

        End Function

        ''' <summary>
        ''' Performs a detail screen custom method named "StockLocation_DeliveryPalletCheckInButton_Click".
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        ''' <returns>The result of the custom method.</returns>
        Friend Function StockLocation_DeliveryPalletCheckInButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                ' Re-reads the stock location by its ID instead of using the cached IsActive
                ' field, so the toggle works from the current stored state.
                Dim result As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.StockLocation_SimpleList.Get(.DeliveryPalletStockLocationID, False, Nothing, Nothing)

                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                ' Anything other than exactly one row ends the click with a single-row error
                ' before any change is made.
                If Not result.IsSingleRow Then
                    Return New CustomMethodSingleRowDataError(result)
                End If

                Dim wasCheckedIn As Boolean = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.ISACTIVE)
                ' Read as non-nullable Integer, so the row must carry a sales order ID.
                Dim salesOrderID As Integer = result.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.SALESORDERID)

                ' Passes the inverse of the active flag. An active pallet sends False, and an
                ' inactive one sends True.
                Dim procResult As ProcResult = APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Execute(Not wasCheckedIn,
                                                                                      .DeliveryPalletStockLocationID)
                If Not procResult.Success Then
                    Return New CustomMethodError(procResult)
                End If

                ' Totals are recalculated before the order is read back, so the flags below
                ' reflect the pallet change.
                procResult = APSV.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID, Nothing, Nothing, Nothing, False, Nothing)
                If Not procResult.Success Then
                    Return New CustomMethodError(procResult)
                End If

                result = APSV.DataLayer.SalesOrder.Get(salesOrderID, Nothing)

                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                If Not result.IsSingleRow Then
                    Return New CustomMethodSingleRowDataError(result)
                End If

                Dim hasNoMissingSalesOrderLine As Boolean = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.HASNOMISSINGSALESORDERLINE)
                Dim hasNoForeignAssetSalesOrderLine As Boolean = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.HASNOFOREIGNASSETSALESORDERLINE)
                Dim hasAllDeliveryPalletCheckedIn As Boolean = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.HASALLDELIVERYPALLETCHECKEDIN)

                'If you just checked in the last pallet then display a message
                If hasAllDeliveryPalletCheckedIn Then

                    ' Completion is offered only when the order has neither missing nor foreign
                    ' asset lines. Otherwise the user is told to ask an office administrator.
                    If hasNoMissingSalesOrderLine AndAlso hasNoForeignAssetSalesOrderLine Then
                        Dim dr As DialogResult = MessageBoxHelper.ShowYesNo("Do you also want to Complete Check In for this Consignment Order?", False)

                        ' Answering No leaves the order as it is, and the screen is still
                        ' refreshed.
                        If dr = DialogResult.Yes Then
                            procResult = APSV.DataLayer.SalesOrder_CheckIn.Execute(salesOrderID, False)
                            If Not procResult.Success Then
                                Return New CustomMethodError(procResult)
                            End If

                            ' Totals are recalculated again after the order check-in, matching the
                            ' step after the pallet change.
                            procResult = APSV.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID, Nothing, Nothing, Nothing, False, Nothing)
                            If Not procResult.Success Then
                                Return New CustomMethodError(procResult)
                            End If

                        End If

                    Else
                        MessageBoxHelper.ShowOK("There are missing or foreign Assets on the Consignment Order. Please ask an office administrator to complete check in", False)
                    End If

                End If

                ' Reached on every path that did not return an error. An early error return skips
                ' the refresh, so the screen can show stale state.
                _cfg.Refresh()
            End With

            Return New CustomMethodSuccess()

        End Function
        ''' <summary>
        ''' Toggles the disposal mode of the current sales order, keeping the other three modes as
        ''' they are.
        ''' </summary>
        Friend Function UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                ' Sends all four current mode flags with only the disposal flag inverted. Each
                ' flag is read with .Value, so PostRefresh must have set them first.
                Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderMode_Update.Execute(Not .IsDisposalCheckInAndDestroy.Value, .IsTriageCheckInAndProcess.Value, .SalesOrderID, .IsNotCheckInPhotoReq.Value, .IsGasRegulatorCheckIn.Value, Nothing)

                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                ' Marks the data binder dirty before refreshing the screen.
                _cfg.DataBinder.IsDirty = True
                _cfg.Refresh()
            End With

            Return New CustomMethodSuccess()

        End Function
        ''' <summary>
        ''' Same pattern as the disposal toggle, but inverts only the triage flag.
        ''' </summary>
        Friend Function UpdateSalesOrderMode_IsTriageCheckInAndProcessButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderMode_Update.Execute(.IsDisposalCheckInAndDestroy.Value, Not .IsTriageCheckInAndProcess.Value, .SalesOrderID, .IsNotCheckInPhotoReq.Value, .IsGasRegulatorCheckIn.Value, Nothing)

                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                _cfg.DataBinder.IsDirty = True
                _cfg.Refresh()
            End With

            Return New CustomMethodSuccess()

        End Function
        ''' <summary>
        ''' Same pattern as the disposal toggle, but inverts only the photo flag. Because that flag
        ''' is a negative, turning it on switches the photo requirement off.
        ''' </summary>
        Friend Function UpdateSalesOrderMode_IsNotCheckInPhotoReqButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderMode_Update.Execute(.IsDisposalCheckInAndDestroy.Value, .IsTriageCheckInAndProcess.Value, .SalesOrderID, Not .IsNotCheckInPhotoReq.Value, .IsGasRegulatorCheckIn.Value, Nothing)

                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                ' Marks the binder dirty first, as the other toggles do, then refreshes.
                _cfg.DataBinder.IsDirty = True

                _cfg.Refresh()
            End With

            Return New CustomMethodSuccess()

        End Function
        ''' <summary>
        ''' Same pattern as the disposal toggle, but inverts only the gas regulator flag.
        ''' </summary>
        Friend Function UpdateSalesOrderMode_IsGasRegulatorCheckInButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderMode_Update.Execute(.IsDisposalCheckInAndDestroy.Value, .IsTriageCheckInAndProcess.Value, .SalesOrderID, .IsNotCheckInPhotoReq.Value, Not .IsGasRegulatorCheckIn.Value, Nothing)

                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                _cfg.DataBinder.IsDirty = True

                _cfg.Refresh()
            End With

            Return New CustomMethodSuccess()

        End Function

        ''' <summary>
        ''' Runs after the editor dialog opened from the add-line button. The screen refreshes only
        ''' when the main form has no next-screen navigation pending.
        ''' </summary>
        Friend Function ADDSALESORDERLINE_CHECKINBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As GALROREN.Main.Screens.SalesOrderLine_CheckIn.Editor.Fields) As ICustomMethodResult
            With _cfg.Fields
                If My.Forms.MainForm.NextScreenNavigation Is Nothing Then
                    _cfg.Refresh()
                End If
            End With
            Return New CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Only highlights the button for F1, F2, F3, F6, F9 or F10; other keys are ignored.
        ''' Application.DoEvents processes pending window messages so the highlight can be drawn.
        ''' </summary>
        Friend Sub KeyDown(e As KeyEventArgs)
            With _cfg.Fields
                Select Case e.KeyCode
                    Case Keys.F1
                        ' F1 has no caption set in PostRefresh and maps to the add-line button.
                        .AddSalesOrderLine_CheckInButton.Highlight()
                        Application.DoEvents()
                    Case Keys.F2
                        .StockLocation_DeliveryPalletCheckInButton.Highlight()
                        Application.DoEvents()
                    Case Keys.F3
                        .UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.Highlight()
                        Application.DoEvents()
                    Case Keys.F6
                        .UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.Highlight()
                        Application.DoEvents()
                    Case Keys.F9
                        .UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.Highlight()
                        Application.DoEvents()
                    Case Keys.F10
                        .UpdateSalesOrderMode_IsGasRegulatorCheckInButton.Highlight()
                        Application.DoEvents()
                End Select
            End With
        End Sub


    End Class
End Namespace
