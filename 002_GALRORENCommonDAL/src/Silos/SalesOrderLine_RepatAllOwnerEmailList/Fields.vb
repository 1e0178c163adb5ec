' Names the result columns for SalesOrderLine_RepatAllOwnerEmailList as string fields whose values
' equal their own names. Callers can then refer to MasterData columns by field instead of literal
' text. The fields are public variables, not constants, so any code can reassign them at run time.
Namespace Silos.SalesOrderLine_RepatAllOwnerEmailList
Public Module Fields
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
    Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
    Public MODULESERIALNO As String = "MODULESERIALNO"
    Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
End Module
End Namespace
