' Partial Fields class, implementing IFields, that exposes four settable grid control properties
' for the dispatch order details.
Namespace DispatchOrder.Details

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These auto-properties start as Nothing until something assigns a grid.
        ''' </summary>
        Public Property DispatchOrderStockLocation_StockCageGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property StockLocation_DispatchPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property DispatchLoadOrderGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property DispatchOrderFileGrid As RalnoRo.WinForms.Controls.Grids.Grid

    End Class

End Namespace
