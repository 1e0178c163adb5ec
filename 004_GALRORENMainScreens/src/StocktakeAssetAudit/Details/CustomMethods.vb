' Holds the screen's custom steps, which BusinessLogic calls around navigation and grid buttons.
' Commit and cancel both ask the user to confirm, and return a cancel result for any answer other
' than Yes. On Yes, they run data layer calls for the StocktakeID, return an error result at the
' first failed call, and close this screen only when all calls succeed. PostInitialise moves to
' the invalid-rows tab when invalid rows exist.
Imports ScreenConfig = GALROREN.Main.Screens.StocktakeAssetAudit.Details
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Namespace StocktakeAssetAudit.Details

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ' ReSharper disable NotAccessedField.Local
        Private ReadOnly _cfg As ScreenConfig.Configuration
        ' ReSharper restore NotAccessedField.Local

        Friend Sub New(ByVal config As ScreenConfig.Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult

            If _cfg.Fields.HasStocktakeAssetAuditImport_InvalidImport = True Then
                _cfg.Fields.Tabs.SelectTab("StocktakeAssetAudit_InvalidImport")
            End If

            Return New CustomMethodSuccess()

        End Function

        ''' <summary>
        ''' Always returns success after showing the value of the clicked row's ErrorMessage column.
        ''' </summary>
        Friend Function StocktakeAssetAudit_InvalidImportGrid_EditStocktakeAssetAuditButton_Click(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult

            Dim f As ScreenConfig.Fields = _cfg.Fields
            Dim err As String = CType(row.Value(ScreenConfig.Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.ErrorMessage), String)

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(err, True)

            Return New CustomMethodSuccess()

        End Function

        ''' <summary>
        ''' The steps run in order: commit the audit, delete the pending import rows, then
        ''' recalculate the stocktake totals. A failure returns an error result at that step, so
        ''' later steps do not run; for example, a failed delete leaves the commit done and the
        ''' totals not recalculated.
        ''' </summary>
        Friend Function CommitImportButton_PreNav(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            Dim f As ScreenConfig.Fields = _cfg.Fields
            Dim ds As System.Windows.Forms.DialogResult
            Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

            ds = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to confirm this Stocktake Asset Audit Import? You will not be able to undo this.")
            If ds <> System.Windows.Forms.DialogResult.Yes Then
                Return New CustomMethodCancel()
            End If

            procResult = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit_Commit.Execute(f.StocktakeID)
            If procResult.Success = False Then
                ' Yields "An error occurred while confirming the Stocktake Asset Audit Import:"
                ' followed by a blank line and the procedure's ErrorMessage.
                Return New CustomMethodError(String.Format("{0} confirming the Stocktake Asset Audit Import:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, procResult.ErrorMessage))
            End If

            procResult = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAuditImport_Delete.Execute(f.StocktakeID)
            If procResult.Success = False Then
                Return New CustomMethodError(procResult)
            End If

            procResult = GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_CalcTotals.Execute(f.StocktakeID)
            If procResult.Success = False Then
                Return New CustomMethodError(procResult)
            End If

            RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)

            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Cancelling only deletes the pending import; nothing is committed and the totals are not
        ''' recalculated.
        ''' </summary>
        Friend Function CancelImportButton_PreNav(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            Dim f As ScreenConfig.Fields = _cfg.Fields
            Dim ds As System.Windows.Forms.DialogResult
            Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

            ds = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?")

            If ds <> System.Windows.Forms.DialogResult.Yes Then
                Return New CustomMethodCancel
            End If

            procResult = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAuditImport_Delete.Execute(f.StocktakeID)
            If procResult.Success = False Then
                Return New CustomMethodError(procResult)
            End If

            RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)

            Return New CustomMethodSuccess

        End Function

    End Class

End Namespace
