Namespace Silos.SalesOrderLine_ForeignAssetPendingList
    ''' <summary>
    ''' Column names of the SalesOrderLine_ForeignAssetPendingList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public FOREIGNASSETCONSIGNMENTCLIENTEMAILSENTDATETIME As String = "FOREIGNASSETCONSIGNMENTCLIENTEMAILSENTDATETIME"
        Public FOREIGNASSETSTATUSNAME As String = "FOREIGNASSETSTATUSNAME"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public MODULESERIALNO As String = "MODULESERIALNO"
        Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERNO As String = "SALESORDERNO"
    End Module
End Namespace
