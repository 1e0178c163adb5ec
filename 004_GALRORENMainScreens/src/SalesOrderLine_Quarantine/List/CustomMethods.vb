' Creates a quarantine transfer sales order from a grid row and then opens it. The two button
' handlers read the row's client ID and asset count and pass them to AddSalesOrder with an Add or
' Remove order type. On the EXC instance the order is made through the SalesOrder_Add editor
' dialog; on other instances it is saved directly after a yes/no confirmation. Transfer lines and
' totals are then calculated, and the details screen opens. Each path ends in a cancel, error or
' success result, which Grid_ButtonClick receives and shows if it carries a message.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Constants.Enums
Imports RalnoRo.WinForms.Base
Imports GALROREN.Main.Screens.SalesOrder_Add.Editor
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids

Namespace SalesOrderLine_Quarantine.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Grid Buttons"

        ''' <summary>
        ''' CInt fails if either column holds Nothing or a non-numeric value. The exception reaches
        ''' the Try in Grid_ButtonClick, which logs it instead of showing a result.
        ''' </summary>
        Friend Function Grid_AddQuarantineAddSalesOrderButton_Click(sender As Object, row As GridRow) As Structures.ICustomMethodResult
            With _cfg.Fields
                Return AddSalesOrder(CInt(row.Value(Fields.Grid_Columns.ConsignmentClientID)), SalesOrderType.QuarantineTransferAdd, CInt(row.Value(Fields.Grid_Columns.QuarantineAddCount)))
            End With
        End Function

        ''' <summary>
        ''' Same as the Add handler, but it uses the QuarantineRemoveCount column and the Remove
        ''' order type.
        ''' </summary>
        Friend Function Grid_AddQuarantineRemoveSalesOrderButton_Click(sender As Object, row As GridRow) As Structures.ICustomMethodResult
            With _cfg.Fields
                Return AddSalesOrder(CInt(row.Value(Fields.Grid_Columns.ConsignmentClientID)), SalesOrderType.QuarantineTransferRemove, CInt(row.Value(Fields.Grid_Columns.QuarantineRemoveCount)))
            End With
        End Function

        ''' <summary>
        ''' assetCount is used only on the EXC path, where it goes to the dialog as
        ''' InvalidAssetCount. The direct-save path ignores it.
        ''' </summary>
        Private Function AddSalesOrder(consignmentClientID As Integer, salesOrderTypeID As SalesOrderType, assetCount As Integer) As Structures.ICustomMethodResult

            Dim salesOrderID As Integer?
            If APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.EXC Then
                ' Open the EXC add screen, allowing the user to make decisions if selecting a Service Contract
                Dim spawnParameters As New GALROREN.Main.Screens.SalesOrder_Add.Editor.SpawnParameters With {.ConsignmentClientID = consignmentClientID, .SalesOrderTypeID = salesOrderTypeID, .InvalidAssetCount = assetCount}
                Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder_Add.Editor.Configuration), spawnParameters)
                With DirectCast(result.Fields, Screens.SalesOrder_Add.Editor.Fields)
                    ' Any dialog result other than Cancel counts as acceptance, and the order ID
                    ' is read from the dialog's fields.
                    If result.Result <> DialogResult.Cancel Then
                        salesOrderID = .SalesOrderID
                    Else
                        Return New Structures.CustomMethodCancel
                    End If
                End With
            Else
                ' Create Transfer Sales Order For Quarantine for all assets
                If MessageBoxHelper.ShowYesNo($"Are you sure you want to add a Quarantine Transfer ({If(salesOrderTypeID = SalesOrderType.QuarantineTransferAdd, "Add", "Remove")}) Order for these Assets?") = DialogResult.No Then
                    Return New Structures.CustomMethodCancel
                End If

                ' ReturnValue of a successful Save is taken as the new order's ID for the steps
                ' below.
                Dim ret As DAL.Framework.ProcResult = APSV.DataLayer.SalesOrder.Save(consignmentClientID, Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing, salesOrderTypeID, Nothing, Nothing, Nothing, Nothing, 1)
                If Not ret.Success Then
                    Return New Structures.CustomMethodError(ret)
                End If
                salesOrderID = ret.ReturnValue
            End If

            ' Calc Quarantine Transfer Lines
            Dim ret2 As DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderTransferLine_ServiceContractID.Execute(salesOrderID)
            ' Each later step returns on failure. The order already exists by then, so it is left
            ' without the remaining calculations and the details screen is not opened.
            If Not ret2.Success Then
                Return New Structures.CustomMethodError(ret2)
            End If

            ' Calc Totals
            ret2 = APSV.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID)
            If Not ret2.Success Then
                Return New Structures.CustomMethodError(ret2)
            End If

            ' Open the Sales Order Screen
            MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = salesOrderID})
            Return New Structures.CustomMethodSuccess()

        End Function

#End Region

    End Class
End Namespace
