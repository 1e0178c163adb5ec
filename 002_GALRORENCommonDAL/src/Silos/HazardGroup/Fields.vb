Namespace Silos.HazardGroup
    ''' <summary>
    ''' Defines the model objects for this silo.
    ''' </summary>
    Public Module Fields


        ' Database column name for HAZARDGROUPID
        Public HAZARDGROUPID As String = "HAZARDGROUPID"

        ' Database column name for HAZARDGROUPNAME
        Public HAZARDGROUPNAME As String = "HAZARDGROUPNAME"

    End Module
End Namespace
