' Holds the column-name strings used to read AssetMatchType rows.
Namespace Silos.AssetMatchType
Public Module Fields
    Public ASSETMATCHTYPEID As String = "ASSETMATCHTYPEID"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public ISALLCHECKEDINASSET As String = "ISALLCHECKEDINASSET"
End Module
End Namespace
