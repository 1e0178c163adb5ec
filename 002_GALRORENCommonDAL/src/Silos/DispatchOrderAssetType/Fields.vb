' Six public, assignable string fields, each set to its own upper-case name, giving shared text
' keys for DispatchOrderAssetType fields.
Namespace Silos.DispatchOrderAssetType

Public Module Fields

    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public DISPATCHORDERASSETTYPEID As String = "DISPATCHORDERASSETTYPEID"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public MAXASSETCOUNT As String = "MAXASSETCOUNT"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ISCOMPLETE As String = "ISCOMPLETE"

End Module

End Namespace
