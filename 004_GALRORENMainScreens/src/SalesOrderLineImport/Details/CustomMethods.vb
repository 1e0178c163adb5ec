' Holds the custom routines that BusinessLogic runs before navigating. Each confirms with the user
' and returns a cancel, error or success result, and that result decides whether navigation goes
' ahead. Commit adds the valid rows to the order and then deletes the import; cancel only deletes
' the import. Both close this screen themselves on success.
Imports RalnoRo
Imports GALROREN.Common

Namespace SalesOrderLineImport.Details
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

#Region "Screen Level Custom Methods"
    Friend Sub New(ByVal config As Configuration)

      Me._cfg = config

    End Sub

    Friend Function SalesOrderLine_InvalidImportGrid_EditSalesOrderLineImportButton_Click(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Structures.ICustomMethodResult

      With Me._cfg.Fields

        ' Shows the row's stored error message and always reports success.
        WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.SalesOrderLine_InvalidImportGrid_Columns.ErrorMessage)), True)

        Return New Structures.CustomMethodSuccess

      End With

    End Function

    Friend Function CommitImportButton_PreNav(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult

      With Me._cfg.Fields

        ' The count comes from the rows loaded in the valid grid; 25 loaded rows give "add 25
        ' Asset(s)".
        If WinForms.Helpers.MessageBoxHelper.ShowYesNo($"Are you sure you want to add {.SalesOrderLine_ValidImportGrid.Data.Rows.Count} Asset(s) to Consignment Order {.SalesOrderNo} for {.ConsignmentClientName}?{vbCrLf}{vbCrLf}You will not be able to undo changes made to these Assets.") <> DialogResult.Yes Then

          Return New Structures.CustomMethodCancel

        End If

        Dim result As DAL.Framework.ProcResult = Helpers.APSV.DataLayer.SalesOrderLine_Commit.Execute(.SalesOrderID)

        If Not result.Success Then

          Return New Structures.CustomMethodError($"An error occurred while adding Asset(s) to the Order:{vbCrLf}{vbCrLf}{result.ErrorMessage}")

        End If

        ' The import is deleted only after the commit succeeds. If this delete fails, the error
        ' result stops navigation even though the lines were already committed.
        result = Helpers.APSV.DataLayer.SalesOrderLineImport_Delete.Execute(.SalesOrderID)

        If Not result.Success Then

          Return New Structures.CustomMethodError(result)

        End If

        ' The screen is closed before success is returned, so the caller opens the order screen
        ' after this one has closed.
        WinForms.Base.MainForm.CloseScreen(Me._cfg)

        Return New Structures.CustomMethodSuccess

      End With

    End Function

    Friend Function CancelImportButton_PreNav(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult

      With Me._cfg.Fields

        If WinForms.Helpers.MessageBoxHelper.ShowYesNo($"Are you sure you want to cancel this import?") <> DialogResult.Yes Then

          Return New Structures.CustomMethodCancel

        End If

        Dim result As DAL.Framework.ProcResult = Helpers.APSV.DataLayer.SalesOrderLineImport_Delete.Execute(.SalesOrderID)

        If Not result.Success Then

          Return New Structures.CustomMethodError(result)

        End If

        WinForms.Base.MainForm.CloseScreen(Me._cfg)

        Return New Structures.CustomMethodSuccess

      End With

    End Function

#End Region

  End Class

End Namespace
