' Immutable pair of Add and Edit flags. Both are set once through the constructor and cannot
' change afterwards.
Namespace StocktakeStockLocation_StockLocationComplete.Editor
Public Structure State

#Region "Declarations"

#End Region

#Region "Properties"
  Public ReadOnly Property Add() As Boolean
  Public ReadOnly Property Edit() As Boolean
#End Region

#Region "Methods"
  Public Sub New(Add As Boolean, Edit As Boolean)
    Me.Add = Add
    Me.Edit = Edit
  End Sub

#End Region
End Structure
End Namespace
