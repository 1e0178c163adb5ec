' Handles the details screen of an undo dispatch approval import, using the dispatch order held in
' the shared Configuration fields. After initialisation it opens the invalid-import tab when the
' fields report invalid rows, and a row button shows that row's error message. Commit asks for
' confirmation and then runs four data-layer procedures in a fixed order before closing the
' screen. Cancel asks for confirmation, deletes only the import and then closes. Both actions
' return CustomMethodCancel when the user does not answer Yes. At the first failed procedure they
' return CustomMethodError, and the screen stays open.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace UndoDispatchApprovalImport.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Constructor "

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Friend constructor; the configuration supplies both the fields read here and the screen that
    ''' CloseScreen closes.
    ''' </summary>
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

    ''' <summary>
    ''' GetValueOrDefault turns an unset flag into False, so the tab switches only when the flag is
    ''' explicitly True.
    ''' </summary>
    Friend Overloads Function PostInitialise() As ICustomMethodResult
        If (_cfg.Fields.HasUndoDispatchApprovalImport_InvalidImport.GetValueOrDefault()) Then
            _cfg.Fields.Tabs.SelectTab("UndoDispatchApproval_InvalidImport")
        End If
        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Shows the ErrorMessage column of the clicked row in an OK box; the sender argument is not
    ''' used.
    ''' </summary>
    Friend Function UndoDispatchApproval_InvalidImportGrid_EditUndoDispatchApprovalImportButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
        With _cfg.Fields
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.ErrorMessage)), True)

            Return New CustomMethodSuccess()
        End With
    End Function

#Region " Target methods "

    ''' <summary>
    ''' Steps run in this order: undo the approval, delete the import records, recalculate sales
    ''' order line totals, then recalculate the dispatch order totals. A failure returns at once, so
    ''' the later steps and the screen close do not run.
    ''' </summary>
    Friend Function CommitImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            If (RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to confirm the Undo Dispatch Approval import?" & " " & "The Asset(s) will no longer be Approved for Dispatch", False) <> DialogResult.Yes) Then
                Return New CustomMethodCancel
            End If

            ' Execute the Dispatch Order commit procedure ...............................

            Dim procedureResult = Common.Helpers.APSV.DataLayer.UndoDispatchApproval_Commit.Execute(.DispatchOrderID)
            If (Not procedureResult.Success) Then
                ' Only this step adds its own explanatory text in front of the procedure's
                ' message; the later steps pass the procedure result on unchanged.
                Return New CustomMethodError("An error occurred while undoing dispatch approval on the Asset(s):" & vbCrLf & vbCrLf & procedureResult.ErrorMessage)
            End If

            ' Execute the Undo Dispatch Approval Import delete procedure ................................

            procedureResult = Common.Helpers.APSV.DataLayer.UndoDispatchApprovalImport_Delete.Execute(.DispatchOrderID)
            If (Not procedureResult.Success) Then
                Return New CustomMethodError(procedureResult)
            End If

            ' Execute the Sales Order Line calculate totals procedure ...........................................................

            procedureResult = Common.Helpers.APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, False, Nothing, Nothing, True, Nothing, Nothing)
            If (Not procedureResult.Success) Then
                Return New CustomMethodError(procedureResult)
            End If

            ' Execute the Dispatch Order calculate totals procedure .............................................................

            procedureResult = Common.Helpers.APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.DispatchOrderID, False, Nothing)
            If (Not procedureResult.Success) Then
                Return New CustomMethodError(procedureResult)
            End If
            ' The screen is closed only after every procedure has succeeded.
            RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg) ' Close screen since we created the Asset(s) Undo Dispatch Approval records already

        End With
        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Cancelling deletes only the import records; no commit or totals procedure runs.
    ''' </summary>
    Friend Function CancelImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            If (RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes) Then
                Return New CustomMethodCancel
            End If

            'Execute the Undo Dispatch Approval Import delete procedure ................................

            Dim procedureResult = Common.Helpers.APSV.DataLayer.UndoDispatchApprovalImport_Delete.Execute(.DispatchOrderID)
            If (Not procedureResult.Success) Then
                Return New CustomMethodError(procedureResult)
            End If

            RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
        End With

        Return New CustomMethodSuccess
    End Function

#End Region

End Class
End Namespace
