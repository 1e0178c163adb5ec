' Holds the column names of service contract assignment data as public string fields, each equal
' to its own upper-case name. Code can index DataRow columns through them instead of repeating
' literals. They are plain fields rather than constants.
Namespace Silos.ServiceContractAssignment

    Public Module Fields

        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public CLIENTID As String = "CLIENTID"
        Public ISINCLUNKNOWNMANUFACTUREYEAR As String = "ISINCLUNKNOWNMANUFACTUREYEAR"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public MANUFACTUREYEARFROM As String = "MANUFACTUREYEARFROM"
        Public MANUFACTUREYEARTO As String = "MANUFACTUREYEARTO"
        Public MODELGROUPID As String = "MODELGROUPID"
        Public SERVICECONTRACTASSIGNMENTID As String = "SERVICECONTRACTASSIGNMENTID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"

    End Module

End Namespace
