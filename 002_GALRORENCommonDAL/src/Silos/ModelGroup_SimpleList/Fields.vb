' Column names for the ModelGroup list result set, used as keys when reading DataRow fields.
Namespace Silos.ModelGroup_SimpleList
Public Module Fields
  Public ASSETMODELID As String = "ASSETMODELID"
  Public ASSETTYPEID As String = "ASSETTYPEID"
  Public CLIENTID As String = "CLIENTID"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
  ''' <summary>
  ''' ApplyLinq reads this column as a Boolean to filter on IsActive.
  ''' </summary>
  Public ISACTIVE As String = "ISACTIVE"
  Public MODELGROUPID As String = "MODELGROUPID"
  Public MODELGROUPNAME As String = "MODELGROUPNAME"
  Public OWNERCLIENTID As String = "OWNERCLIENTID"
  Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
  Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
End Module
End Namespace
