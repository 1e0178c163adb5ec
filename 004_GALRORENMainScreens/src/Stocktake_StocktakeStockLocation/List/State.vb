' Holds three screen condition flags as an immutable value, set only by the constructor and read
' through read-only properties.
Namespace Stocktake_StocktakeStockLocation.List
Public Structure State

    Public ReadOnly Property HasLocationID As Boolean
    Public ReadOnly Property HasNoGridData As Boolean
    Public ReadOnly Property HasNoStocktakeIDFilter As Boolean


    Public Sub New(ByVal HasLocationID As Boolean, ByVal HasNoGridData As Boolean, ByVal HasNoStocktakeIDFilter As Boolean)
        Me.HasLocationID = HasLocationID
        Me.HasNoGridData = HasNoGridData
        Me.HasNoStocktakeIDFilter = HasNoStocktakeIDFilter
    End Sub
End Structure
End Namespace
