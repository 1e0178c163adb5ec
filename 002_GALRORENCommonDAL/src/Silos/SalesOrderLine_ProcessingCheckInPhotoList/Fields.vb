' Column names of the procedure's result set. ApplyLinq reads the four ID columns by these names,
' so they must match the procedure's output.
Namespace Silos.SalesOrderLine_ProcessingCheckInPhotoList
Public Module Fields
    ''' <summary>
    ''' Declared as public fields rather than constants, so an assignment anywhere changes the names
    ''' used.
    ''' </summary>
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CHECKINPHOTODATE As String = "CHECKINPHOTODATE"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public SERVICETYPEID As String = "SERVICETYPEID"
    Public SERVICETYPENAME As String = "SERVICETYPENAME"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
End Module
End Namespace
