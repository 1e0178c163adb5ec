' Column-name constants for this silo, including MODELGROUPID; each value matches its name.
Namespace Silos.Manufacturer_ByModelGroupOrAssetModel
Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MODELGROUPID As String = "MODELGROUPID"
End Module
End Namespace
