Namespace StocktakeStockLocation_StockCageComplete.Editor
  ''' <summary>
  ''' Immutable snapshot: the four flags are set only through the constructor and exposed read-only.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' A State created as Nothing or without this constructor has all four fields False, so code
    ''' reading a default value sees every flag off.
    ''' </summary>
    Private _Add As Boolean
    Private _Edit As Boolean
    Private _HasNoPending As Boolean
    Private _IsNotAssetAuditOrDispatchPalletWithReSort As Boolean

    Public ReadOnly Property Add As Boolean
      Get
        Return _Add
      End Get
    End Property

    Public ReadOnly Property Edit As Boolean
      Get
        Return _Edit
      End Get
    End Property

    Public ReadOnly Property HasNoPending As Boolean
      Get
        Return _HasNoPending
      End Get
    End Property

    Public ReadOnly Property IsNotAssetAuditOrDispatchPalletWithReSort As Boolean
      Get
        Return _IsNotAssetAuditOrDispatchPalletWithReSort
      End Get
    End Property

    ''' <summary>
    ''' All four parameters are Booleans taken in field order, so swapped positional arguments still
    ''' compile; named arguments such as New State(Add:=True, Edit:=False, ...) keep each value on
    ''' its intended flag.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasNoPending As Boolean, IsNotAssetAuditOrDispatchPalletWithReSort As Boolean)
      _Add = Add
      _Edit = Edit
      _HasNoPending = HasNoPending
      _IsNotAssetAuditOrDispatchPalletWithReSort = IsNotAssetAuditOrDispatchPalletWithReSort
    End Sub

  End Structure
End Namespace
