' Column names that ApplyLinq reads from cached rows when filtering by model, manufacturer and
' asset type.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Silos.ManufacturerModel

    Public Module Fields

        Public ASSETMODELID As String = "ASSETMODELID"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public MANUFACTURERMODELID As String = "MANUFACTURERMODELID"
        Public ASSETTYPEID As String = "ASSETTYPEID"

    End Module

End Namespace
