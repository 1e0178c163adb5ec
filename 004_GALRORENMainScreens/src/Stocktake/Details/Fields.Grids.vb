' Holds five grid controls for the stocktake details screen as read-write properties. Each
' property passes straight through to its own underscore-prefixed backing field, with no shared
' state between them. Setters store the given reference as it is and getters return it unchanged,
' so the properties can be set in any order.
Namespace Stocktake.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Public Property StocktakeStockLocation_DispatchPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                ' This returns Nothing until a grid is assigned, and the other four getters behave
                ' the same way.
                Return _StocktakeStockLocation_DispatchPalletGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                ' Assigning here replaces any earlier grid without checks, so Nothing is accepted
                ' and later read back.
                _StocktakeStockLocation_DispatchPalletGrid = value
            End Set
        End Property

        Public Property StocktakeItemGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _StocktakeItemGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                _StocktakeItemGrid = value
            End Set
        End Property

        Public Property StocktakeAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _StocktakeAssetGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                _StocktakeAssetGrid = value
            End Set
        End Property

        Public Property MovementGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _MovementGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                _MovementGrid = value
            End Set
        End Property

        Public Property StockLocationMovementGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _StockLocationMovementGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                _StockLocationMovementGrid = value
            End Set
        End Property
    End Class
End Namespace
