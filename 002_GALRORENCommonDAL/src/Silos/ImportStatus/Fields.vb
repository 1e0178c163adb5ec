Namespace Silos.ImportStatus
    ''' <summary>
    ''' Defines the model objects for this silo.
    ''' </summary>
    Public Module Fields


        ' Database column name for IMPORTSTATUSID
        Public IMPORTSTATUSID As String = "IMPORTSTATUSID"

        ' Database column name for IMPORTSTATUSNAME
        Public IMPORTSTATUSNAME As String = "IMPORTSTATUSNAME"

    End Module
End Namespace
