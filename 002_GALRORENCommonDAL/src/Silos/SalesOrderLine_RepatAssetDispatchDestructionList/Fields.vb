' Gives the column names of the dispatch and destruction list result as module-level strings, each
' equal to its field name. CacheItem.ApplyLinq reads COMPOSITEOWNERCLIENTID through this module to
' filter cached rows by client.
Namespace Silos.SalesOrderLine_RepatAssetDispatchDestructionList
Public Module Fields

    Public APPROVEDFORDISPATCHCOUNT As String = "APPROVEDFORDISPATCHCOUNT"

    Public ASSETTYPEID As String = "ASSETTYPEID"

    Public ASSETTYPENAME As String = "ASSETTYPENAME"

    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"

    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"

    Public ALLOWNERSNOTIFICATIONEXPIREDCOUNT As String = "ALLOWNERSNOTIFICATIONEXPIREDCOUNT"

    Public COMPOSITEOWNERCLIENTID As String = "COMPOSITEOWNERCLIENTID"

    Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"

    Public ISAPPROVABLE As String = "ISAPPROVABLE"

    Public ISDISPATCHABLE As String = "ISDISPATCHABLE"

    Public DISPATCHREQUIREDCOUNT As String = "DISPATCHREQUIREDCOUNT"

    Public APPROVEDFORDESTRUCTIONCOUNT As String = "APPROVEDFORDESTRUCTIONCOUNT"

End Module
End Namespace
