' Supplies the custom hook methods for the sales order details screen, each working on the field
' set held by the shared configuration and returning a custom method result that signals success,
' cancel, validation failure or error. The pre-navigation hooks gate a button by returning a
' validation or cancel result, and the post-navigation hook saves what the file dialog produced
' and then refreshes the screen. Every email sender follows one sequence: load the single
' configuration row for the body text, attach a PDF summary report, add the order's recipients and
' send, stopping at the first critical failure. The check-in handler reloads the order and offers
' to complete check-in only when three flags on it all hold.
Namespace SalesOrder.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    ''' <summary>
    ''' The configuration given to the constructor; every method reads or writes its Fields, and the
    ''' class keeps no other state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub


    ''' <summary>
    ''' For transfer orders, sets the asset match type filter on the line grid to the fixed value 12
    ''' after a refresh; for other orders the filter is left as it is.
    ''' </summary>
    Friend Function PostRefresh() As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            If .IsTransfer Then .SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.SelectedValue = New Integer?(12)
        End With

        Return New Common.Structures.CustomMethodSuccess
    End Function


    ''' <summary>
    ''' Stops the check-in button while the order status equals CheckInPartial, returning a
    ''' validation result with this message; any other status lets navigation go ahead.
    ''' </summary>
    Friend Function CHECKINSALESORDERBUTTON_PreNav(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        If _cfg.Fields.SalesOrderStatusID = CInt(Common.DAL.Constants.Enums.SalesOrderStatus.CheckInPartial) Then
            Return New Common.Structures.CustomMethodValidation("Delivery Pallet check in must be completed")
        Else
            Return New Common.Structures.CustomMethodSuccess
        End If
    End Function


    ''' <summary>
    ''' Takes a photo before the add-file dialog opens. Cancelling the camera cancels the
    ''' navigation, and a failed capture returns the camera's error message.
    ''' </summary>
    Friend Function MAIN_ADDFILEREFBUTTON_PRENAV(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Dim result = CameraHelper.CameraCapture(CameraHelper.CaptureType.Photo)

            If result.IsCancelled Then
                Return New Common.Structures.CustomMethodCancel
            ElseIf Not result.Success Then
                Return New Common.Structures.CustomMethodError(result.ErrorMessage)
            Else
                ' The captured file's path is stored on the shared fields only when the capture
                ' succeeds, so a cancelled or failed capture leaves SourceFilePath unchanged.
                .SourceFilePath = result.FilePath

                Return New Common.Structures.CustomMethodSuccess
            End If
        End With
    End Function

    ''' <summary>
    ''' Runs after the dialog returns: it links the dialog's FileRefID to this order by saving a
    ''' SalesOrderFile row, with Nothing for the second argument, and reloads the screen only if the
    ''' save succeeds.
    ''' </summary>
    Friend Function MAIN_ADDFILEREFBUTTON_POSTNAV(sender As Object, e As EventArgs, dialogFields As FileRef.Editor.Fields) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Dim result = Common.Helpers.APSV.DataLayer.SalesOrderFile.Save(dialogFields.FileRefID, Nothing, .SalesOrderID)
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            Else
                _cfg.Refresh()

                Return New Common.Structures.CustomMethodSuccess
            End If
        End With
    End Function

    'LOCATIONS - DELIVERY PALLETs
    Friend Function StockLocation_DeliveryPallet_PrintAllLabelsButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        ' Builds one delivery pallet label report for each row of the pallet grid and sends them
        ' all to PrintReportList together. An empty grid passes an empty list.
        With _cfg.Fields
            Dim reports As New List(Of RalnoRo.Reporting.Interfaces.IReport)
            For Each row As DataRow In .StockLocation_DeliveryPalletGrid.Data.Rows
                ' The stock location ID is read as a nullable integer, so a row with a null ID
                ' still produces a report object.
                reports.Add(New Common.Reports.StockLocationLabel_DeliveryPallet.Custom.Report(row.Field(Of Integer?)(Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONID)))
            Next

            RalnoRo.WinForms.PrintHelper.PrintReportList(reports)

            Return New Common.Structures.CustomMethodSuccess
        End With
    End Function

    ''' <summary>
    ''' Prints the label for the single grid row whose button was clicked, using that row's
    ''' StockLocationID column.
    ''' </summary>
    Friend Function StockLocation_DeliveryPalletGrid_PrintLabelButton_Click(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            RalnoRo.WinForms.PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_DeliveryPallet.Custom.Report(row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID)))

            Return New Common.Structures.CustomMethodSuccess
        End With
    End Function


    ''' <summary>
    ''' The three consignment summary senders differ only in subject, the configuration column
    ''' holding the body text, and which one of the report's five Boolean arguments is True: the
    ''' first here, the second for the triage consignment client, and the fifth for repatriation.
    ''' SalesOrderID.Value requires the order ID to be set.
    ''' </summary>
    Friend Function SendEmail_DisposalServiceSummary(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Return SendEmail_ConsignmentSummary(String.Format("Consignment Order {0} - Disposal Service Summary", .SalesOrderNoTextBox.Value), Common.DAL.Silos.Config.Fields.DISPOSAL_SUMMARYEMAILTEXT, New Common.Reports.SalesOrder_Summary.Custom.Report(.SalesOrderID.Value, True, False, False, False))
        End With
    End Function

    Friend Function SendEmail_RepatriationServiceSummary(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Return SendEmail_ConsignmentSummary(String.Format("Consignment Order {0} - Repatriation Service Summary", .SalesOrderNoTextBox.Value), Common.DAL.Silos.Config.Fields.REPATRIATION_CONSIGNMENTCLIENTEMAILTEXT, New Common.Reports.SalesOrder_Summary.Custom.Report(.SalesOrderID.Value, False, False, False, True))
        End With
    End Function

    Friend Function SendEmail_TriageConsignmentServiceSummary(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Return SendEmail_ConsignmentSummary(String.Format("Consignment Order {0} - Triage Service Summary - Consignment Client", .SalesOrderNoTextBox.Value), Common.DAL.Silos.Config.Fields.TRIAGE_CONSIGNMENTCLIENTEMAILTEXT, New Common.Reports.SalesOrder_Summary.Custom.Report(.SalesOrderID.Value, False, True, False, False))
        End With
    End Function

    ''' <summary>
    ''' Follows the same steps as SendEmail_ConsignmentSummary but sets the fourth report flag and
    ''' takes its recipients from the originator list. That helper always uses the consignment
    ''' recipient list, which is why this sender repeats the steps instead of calling it.
    ''' </summary>
    Friend Function SendEmail_TriageOriginatorServiceSummary(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' The configuration query must succeed and return exactly one row. A failed query
            ' returns an error, and any other row count returns a single-row data error.
            Dim configResult = Common.Helpers.APSV.DataLayer.Config.Get()
            If Not configResult.Success Then
                Return New Common.Structures.CustomMethodError(configResult)
            ElseIf Not configResult.IsSingleRow Then
                Return New Common.Structures.CustomMethodSingleRowDataError(configResult)
            Else
                Dim email As New Common.Helpers.EmailHelper
                email.Body = configResult.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Config.Fields.TRIAGE_ORIGINATORCLIENTEMAILTEXT)
                email.Subject = String.Format("Consignment Order {0} - Triage Service Summary - Originator", .SalesOrderNoTextBox.Value)

                Dim emailResult = email.AttachPDFReport(New Common.Reports.SalesOrder_Summary.Custom.Report(.SalesOrderID.Value, False, False, True, False))
                ' Only critical errors stop the send; a non-critical result from the email helper
                ' is ignored and processing continues.
                If emailResult.IsCriticalError Then Return New Common.Structures.CustomMethodError(emailResult)

                Dim recipients = Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.Get(.SalesOrderID)
                If Not recipients.Success Then
                    Return New Common.Structures.CustomMethodError(recipients)
                Else
                    ' The three column names tell AddRecipientData which fields of each recipient
                    ' row hold the address, the display name and the CC flag.
                    emailResult = email.AddRecipientData(recipients, Common.DAL.Silos.SalesOrder_OriginatorRecipientList.Fields.EMAILADDRESS, Common.DAL.Silos.SalesOrder_OriginatorRecipientList.Fields.DISPLAYNAME, Common.DAL.Silos.SalesOrder_OriginatorRecipientList.Fields.ISCC)
                    If emailResult.IsCriticalError Then Return New Common.Structures.CustomMethodError(emailResult)

                    emailResult = email.Send
                    If emailResult.IsCriticalError Then Return New Common.Structures.CustomMethodError(emailResult)

                End If

                ' Reached once the recipients were loaded and no step reported a critical error.
                Return New Common.Structures.CustomMethodSuccess
            End If
        End With
    End Function

    ''' <summary>
    ''' Shared body of the consignment summary senders. bodyTextField is a column name in the single
    ''' configuration row, and report is attached as a PDF.
    ''' </summary>
    Private Function SendEmail_ConsignmentSummary(subject As String, bodyTextField As String, report As RalnoRo.Reporting.Interfaces.IReport) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Dim configResult = Common.Helpers.APSV.DataLayer.Config.Get()
            If Not configResult.Success Then
                Return New Common.Structures.CustomMethodError(configResult)
            ElseIf Not configResult.IsSingleRow Then
                Return New Common.Structures.CustomMethodSingleRowDataError(configResult)
            Else
                Dim email As New Common.Helpers.EmailHelper
                email.Subject = subject
                email.Body = configResult.Data.Rows(0).Field(Of String)(bodyTextField)

                Dim emailResult = email.AttachPDFReport(report)
                If emailResult.IsCriticalError Then Return New Common.Structures.CustomMethodError(emailResult)

                ' Recipients come from the consignment recipient list for this order; a failed
                ' query returns its error before anything is sent.
                Dim recipients = Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.Get(.SalesOrderID)
                If Not recipients.Success Then
                    Return New Common.Structures.CustomMethodError(recipients)
                Else
                    emailResult = email.AddRecipientData(recipients, Common.DAL.Silos.SalesOrder_ConsignmentRecipientList.Fields.EMAILADDRESS, Common.DAL.Silos.SalesOrder_ConsignmentRecipientList.Fields.DISPLAYNAME, Common.DAL.Silos.SalesOrder_ConsignmentRecipientList.Fields.ISCC)
                    If emailResult.IsCriticalError Then Return New Common.Structures.CustomMethodError(emailResult)

                    emailResult = email.Send
                    If emailResult.IsCriticalError Then Return New Common.Structures.CustomMethodError(emailResult)

                End If

                Return New Common.Structures.CustomMethodSuccess
            End If
        End With
    End Function


    'CUSTOM BUTTONS
    Friend Function SalesOrder_CheckIn(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As Common.Structures.ICustomMethodResult
        ' Reads the order afresh from the data layer, failing unless exactly one row comes back,
        ' and uses three Boolean flags on that row to decide whether to offer full check-in.
        Dim orderFields = _cfg.Fields
        Dim result = Common.Helpers.APSV.DataLayer.SalesOrder.Get(orderFields.SalesOrderID, Nothing)
        If Not result.Success Then
            Return New Common.Structures.CustomMethodError(result)
        ElseIf Not result.IsSingleRow Then
            Return New Common.Structures.CustomMethodSingleRowDataError(result)
        Else
            Dim HasNoMissingSalesOrderLine As Boolean = result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.HASNOMISSINGSALESORDERLINE)
            Dim HasNoForeignAssetSalesOrderLine As Boolean = result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.HASNOFOREIGNASSETSALESORDERLINE)
            Dim HasAllDeliveryPalletCheckedIn As Boolean = result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.HASALLDELIVERYPALLETCHECKEDIN)

            ' The user is asked only when all three flags are True. For example, if any delivery
            ' pallet is not yet checked in, no prompt appears and the method still returns success
            ' with nothing done.
            If HasAllDeliveryPalletCheckedIn Then
                If HasNoMissingSalesOrderLine Then
                    If HasNoForeignAssetSalesOrderLine Then
                        Dim dlgResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Do you also want to complete Check In for this Consignment Order?")
                        If dlgResult = DialogResult.Yes Then

                            ' Check-in runs first, with False as its second argument, and totals
                            ' are recalculated after it. A failed check-in skips the
                            ' recalculation. If only the recalculation fails, the check-in has
                            ' already run and is not undone here.
                            Dim checkInResult = Common.Helpers.APSV.DataLayer.SalesOrder_CheckIn.Execute(orderFields.SalesOrderID, False)
                            If Not checkInResult.Success Then
                                Return New Common.Structures.CustomMethodError(checkInResult)
                            End If

                            Dim calcTotalsResult = Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(orderFields.SalesOrderID)
                            If Not calcTotalsResult.Success Then
                                Return New Common.Structures.CustomMethodError(calcTotalsResult)
                            End If
                        End If
                    End If
                End If
            End If

            ' Also reached when the user answers No or when a flag is False, so these cases return
            ' success as well.
            Return New Common.Structures.CustomMethodSuccess
        End If
    End Function
End Class
End Namespace
