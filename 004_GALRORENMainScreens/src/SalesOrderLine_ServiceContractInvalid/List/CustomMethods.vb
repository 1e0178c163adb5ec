' Creates an invalid service contract transfer sales order for one grid row and opens it. When the
' application instance is HAR, the order comes from the sales order add editor dialog. Otherwise
' it is saved directly through DataLayer.SalesOrder.Save after a Yes/No confirmation. Both paths
' yield a sales order ID, which drives the transfer line procedure, the totals procedure and the
' opening of the details screen. Outcomes are returned as cancel, error or success objects for the
' business logic to report.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.SalesOrder.Details
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Main.Screens.SalesOrder_Add.Editor

Namespace SalesOrderLine_ServiceContractInvalid.List

Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' A failing procedure returns a CustomMethodError at once, so the later steps and the details
    ''' screen are skipped. Steps that already ran are not undone by this method.
    ''' </summary>
    Friend Function Grid_AddSalesOrderButton_Click(sender As Object, row As GridRow) As ICustomMethodResult

#Disable Warning IDE0044 ' Add readonly modifier
        Dim fields As Fields = _cfg.Fields
#Enable Warning IDE0044 ' Add readonly modifier

        '
        '   This "Write Once" Custom Method is called from more than one location (i.e. GridButton, Toolbar).
        '   It can also be called from custom code.
        '
        '   To stop regeneration create the method again with a different name.
        '

        Dim salesOrderID As Integer?
        If APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.HAR Then

            ' The dialog is prefilled with the row's client, the invalid service contract transfer
            ' order type and the row's invalid asset count.
            Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(SalesOrder_Add.Editor.Configuration), New SalesOrder_Add.Editor.SpawnParameters With {.ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID), .SalesOrderTypeID = CInt(Common.DAL.Constants.Enums.SalesOrderType.InvalidServiceContractTransfer), .InvalidAssetCount = row.Value(Fields.Grid_Columns.InvalidServiceContractCount)})

            Dim editorFields As SalesOrder_Add.Editor.Fields = screenResult.Fields
            ' Any dialog result other than Cancel is treated as a created order, and its ID is
            ' read from the editor's fields.
            If screenResult.Result <> DialogResult.Cancel Then
                salesOrderID = editorFields.SalesOrderID
            Else
                Return New CustomMethodCancel
            End If

        Else

            Dim message As String = $"Are you sure you want to add an Invalid Service Contract Transfer Order for {row.Value(Fields.Grid_Columns.ConsignmentClientName)} with {row.Value(Fields.Grid_Columns.InvalidServiceContractCount)} Asset(s)?"
            If MessageBoxHelper.ShowYesNo(message, False) = DialogResult.No Then
                Return New CustomMethodCancel
            End If

            Dim result As ProcResult = DataLayer.SalesOrder.Save(row.Value(Fields.Grid_Columns.ConsignmentClientID), Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing, 7, Nothing, Nothing, Nothing, Nothing, 1)
            If Not result.Success Then
                Return New CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_ServiceContractInvalid.List\CustomMethods.vb", NameOf(Grid_AddSalesOrderButton_Click))
            End If
            ' The save procedure's return value becomes the new order's ID.
            salesOrderID = result.ReturnValue

        End If

        ' Both paths meet here with salesOrderID set; the transfer line procedure runs before
        ' totals are calculated for the same order.
        Dim procResult As ProcResult = DataLayer.SalesOrderTransferLine_ServiceContractID.Execute(salesOrderID, Nothing)
        If Not procResult.Success Then
            Return New CustomMethodError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_ServiceContractInvalid.List\CustomMethods.vb", NameOf(Grid_AddSalesOrderButton_Click))
        End If

        procResult = DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID, Nothing, Nothing, Nothing, False, Nothing)
        If Not procResult.Success Then
            Return New CustomMethodError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_ServiceContractInvalid.List\CustomMethods.vb", NameOf(Grid_AddSalesOrderButton_Click))
        End If

        MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters With {.SalesOrderID = salesOrderID}, False)
        Return New CustomMethodSuccess

    End Function

End Class

End Namespace
