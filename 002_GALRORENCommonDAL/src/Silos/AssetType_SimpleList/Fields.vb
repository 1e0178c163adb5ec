' Column name strings for the asset type list rows; ApplyLinq filters on ASSETTYPEID.
Namespace Silos.AssetType_SimpleList

Public Module Fields
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"

End Module

End Namespace
