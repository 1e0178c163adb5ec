' Handles the undo repat asset action import screen. After setup it brings the invalid-rows tab
' forward when invalid rows exist, an invalid-row button shows that row's error, and two tool
' buttons commit or cancel the import. Both buttons ask for confirmation and run data layer
' procedures keyed by the owner client. They close the screen only when every procedure reports
' success; any failure returns an error result and the screen is not closed.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace UndoRepatAssetActionImport.Details

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Private Variables "

        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Custom Methods "

        Friend Function PostInitialise() As ICustomMethodResult

            ' When the fields report invalid import rows, the invalid-rows tab is selected so
            ' those rows are shown first.
            If _cfg.Fields.HasUndoRepatAssetActionImport_InvalidImport = True Then
                _cfg.Fields.Tabs.SelectTab("UndoRepatAssetAction_InvalidImport")
            End If

            Return New CustomMethodSuccess

        End Function

        Friend Function UndoRepatAssetAction_InvalidImportGrid_EditUndoRepatAssetActionButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
            With _cfg.Fields
            End With

            ' Shows the clicked invalid row's ErrorMessage column, converted to text, in an OK
            ' message box.
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.ErrorMessage)), True)

            Return New CustomMethodSuccess

        End Function

#End Region

#Region " Tool Buttons "

        Friend Function CommitImportButton_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

            With _cfg.Fields

                ' Any answer but Yes returns a cancel result before any data call is made.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to confirm the Undo Repat Assets Action import? The Asset(s) will no longer be Approved for Destruction or Approved for Dispatch and will no longer have an Owner.", False) <> DialogResult.Yes Then
                    Return New CustomMethodCancel
                End If

                ' Each step runs only if the one before succeeded. A failed commit returns its
                ' error text, and the import rows are not deleted.
                Dim pr As ProcResult = APSV.DataLayer.UndoRepatAssetAction_Commit.Execute(.OwnerClientID)
                If Not pr.Success Then
                    Return New CustomMethodError($"An error occurred while removing Repat Asset Decision from the Asset(s):{vbCrLf}{vbCrLf}{pr.ErrorMessage}")
                End If

                ' Clears the owner client's import rows once the commit has succeeded.
                pr = APSV.DataLayer.UndoRepatAssetActionImport_Delete.Execute(.OwnerClientID)
                If Not pr.Success Then
                    Return New CustomMethodError(pr)
                End If

                ' Sales order line totals and then dispatch order totals are recalculated after
                ' the asset changes, and a failure in either returns before the screen closes.
                pr = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, False, Nothing, Nothing, True, Nothing, Nothing)
                If Not pr.Success Then
                    Return New CustomMethodError(pr)
                End If

                pr = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(Nothing, True, Nothing)
                If Not pr.Success Then
                    Return New CustomMethodError(pr)
                End If

                ' This line is reached only after all four procedures have succeeded.
                MainForm.CloseScreen(_cfg)

            End With

            Return New CustomMethodSuccess

        End Function

        Friend Function CancelImportButton_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

            With _cfg.Fields

                ' Cancelling discards the import rows for the owner client without running the
                ' commit or any total recalculation.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes Then
                    Return New CustomMethodCancel
                End If

                Dim pr As ProcResult = APSV.DataLayer.UndoRepatAssetActionImport_Delete.Execute(.OwnerClientID)
                If Not pr.Success Then
                    Return New CustomMethodError(pr)
                End If

                MainForm.CloseScreen(_cfg)

            End With

            Return New CustomMethodSuccess

        End Function

#End Region

    End Class

End Namespace
