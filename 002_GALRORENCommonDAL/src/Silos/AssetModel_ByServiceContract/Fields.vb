' Column names read from the asset model by service contract result rows.
Namespace Silos.AssetModel_ByServiceContract
Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
End Module
End Namespace
