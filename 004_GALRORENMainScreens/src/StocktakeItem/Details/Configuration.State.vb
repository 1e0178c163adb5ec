' Immutable set of five flags describing the screen's mode and filter condition, filled once
' through the constructor and read through read-only properties.
Imports StructuresModel = GALROREN.Common.Structures.Model

Namespace StocktakeItem.Details
  Public Structure State
    ''' <summary>
    ''' All five arguments are Booleans, so a swapped order still compiles; callers must keep this
    ''' order.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasInvalidGrid As Boolean, HasNoStocktakeStockLocationIDFilter As Boolean, StocktakeStockLocationIDFilter_IsComplete As Boolean)
      Me._Add = Add
      Me._Edit = Edit
      Me._HasInvalidGrid = HasInvalidGrid
      Me._HasNoStocktakeStockLocationIDFilter = HasNoStocktakeStockLocationIDFilter
      Me._StocktakeStockLocationIDFilter_IsComplete = StocktakeStockLocationIDFilter_IsComplete
    End Sub
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasInvalidGrid As Boolean
    Public ReadOnly Property HasNoStocktakeStockLocationIDFilter As Boolean
    Public ReadOnly Property StocktakeStockLocationIDFilter_IsComplete As Boolean
  End Structure

End Namespace
