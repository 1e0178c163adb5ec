Namespace Silos.HourOfDay
    ''' <summary>
    ''' Defines the model objects for this silo.
    ''' </summary>
    Public Module Fields


        ' Database column name for HOUROFDAY
        Public HOUROFDAY As String = "HOUROFDAY"

    End Module
End Namespace
