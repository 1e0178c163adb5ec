Namespace Silos.AssetServiceItem_CodeAndFailureExport

Public Module Fields
  Public ASSETMODELID As String = "ASSETMODELID"
  Public ASSETMODELNAME As String = "ASSETMODELNAME"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ASSETSERVICEITEMSTATUSNAME As String = "ASSETSERVICEITEMSTATUSNAME"
  Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
  Public ASSETTYPEID As String = "ASSETTYPEID"
  Public FAILURECATEGORYID As String = "FAILURECATEGORYID"
  Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
  Public FILTERASSETSERVICEITEMSTATUSID As String = "FILTERASSETSERVICEITEMSTATUSID"
  ''' <summary>
  ''' ApplyLinq reads ISINSTOCK and ISLAST as non-nullable Boolean, so these columns must hold bit
  ''' values without nulls whenever those filters are on.
  ''' </summary>
  Public ISINSTOCK As String = "ISINSTOCK"
  Public ISLAST As String = "ISLAST"
  Public POSTTESTRESULTTEXT As String = "POSTTESTRESULTTEXT"
  Public PRETESTRESULTTEXT As String = "PRETESTRESULTTEXT"
  Public PROCESSEDDATETIME As String = "PROCESSEDDATETIME"
  Public REPAIRSUCCESSYNANSWERID As String = "REPAIRSUCCESSYNANSWERID"
  Public REPAIRSUCCESSYNANSWERNAME As String = "REPAIRSUCCESSYNANSWERNAME"
  Public SALESORDERNO As String = "SALESORDERNO"
  Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
  Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
  Public SERVICEITEMFULLNAME As String = "SERVICEITEMFULLNAME"
  Public SERVICEITEMNOTES As String = "SERVICEITEMNOTES"
  Public SERVICEITEMTYPEID As String = "SERVICEITEMTYPEID"
  Public SOFTWARECODE As String = "SOFTWARECODE"
  Public ASSETTYPENAME As String = "ASSETTYPENAME"
  Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
End Module

End Namespace
