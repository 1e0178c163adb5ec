' An immutable snapshot of four editor flags, each set once through the constructor.
Namespace ServiceItemFailureCategory.Editor
Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasProcessedAssetServiceItem As Boolean
  Public ReadOnly Property IsNotWarranty As Boolean

  ''' <summary>
  ''' All four values must be passed in; a default State has every flag False.
  ''' </summary>
  Public Sub New(ByVal Add As Boolean,
                  ByVal Edit As Boolean,
                  ByVal HasProcessedAssetServiceItem As Boolean,
                  ByVal IsNotWarranty As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.HasProcessedAssetServiceItem = HasProcessedAssetServiceItem
    Me.IsNotWarranty = IsNotWarranty
  End Sub

End Structure
End Namespace
