' Column names of the service contract model data, each constant equal to its own name.
Namespace Silos.ServiceContractModel
  Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public SERVICECONTRACTMODELID As String = "SERVICECONTRACTMODELID"
  End Module

End Namespace
