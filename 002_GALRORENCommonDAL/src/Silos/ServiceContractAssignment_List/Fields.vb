' Names the columns read from the list query's rows as public string fields, each equal to its own
' upper-case name. ApplyLinq reads SERVICECONTRACTID, MANUFACTURERID, MODELGROUPID and
' ASSETMODELID through these when it filters cached rows. Each value must therefore match a column
' that the stored procedure returns.
Namespace Silos.ServiceContractAssignment_List

    Public Module Fields

        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public CLIENTID As String = "CLIENTID"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public SERVICECONTRACTASSIGNMENTID As String = "SERVICECONTRACTASSIGNMENTID"
        Public MANUFACTUREYEARFROM As String = "MANUFACTUREYEARFROM"
        Public MANUFACTUREYEARTO As String = "MANUFACTUREYEARTO"
        Public MODELGROUPID As String = "MODELGROUPID"
        Public ISINCLUNKNOWNMANUFACTUREYEAR As String = "ISINCLUNKNOWNMANUFACTUREYEAR"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"

    End Module

End Namespace
