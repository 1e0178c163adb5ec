' Declares public string fields naming asset instance columns, compiled only when CACHESERVICE is
' not defined.
#If Not CACHESERVICE Then
Namespace Silos.AssetInstance
    Public Module Fields
        Public ASSETINSTANCEID As String = "ASSETINSTANCEID"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public REVERSEREPAIRCHILDASSETTYPE As String = "REVERSEREPAIRCHILDASSETTYPE"
    End Module
End Namespace
#End If
