' Saves a grid row by assigning the configured dispatch load ID to that row's dispatch pallet
' stock location through a data-layer call, returning its result.
Namespace StockLocation_AssignDispatchLoad.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Grid_GridSave(row As DataRow) As Common.DAL.Framework.ProcResult

        Dim f = _cfg.Fields

        ' The stock location ID is read as a nullable Integer, so a DBNull cell passes Nothing
        ' instead of throwing.
        Return Common.Helpers.APSV.DataLayer.StockLocation_AssignDispatchPalletDispatchLoadID.Execute(
            f.DispatchLoadID,
            row.Field(Of Integer?)(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.DISPATCHPALLETSTOCKLOCATIONID),
            False
         )
    End Function

End Class
End Namespace
