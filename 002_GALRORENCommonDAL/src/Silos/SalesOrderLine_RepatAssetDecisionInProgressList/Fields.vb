Namespace Silos.SalesOrderLine_RepatAssetDecisionInProgressList
    ''' <summary>
    ''' Column names of the SalesOrderLine_RepatAssetDecisionInProgressList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' These are Public module variables rather than Const, so every use reads the value
        ''' current at run time, and an assignment anywhere would change the name that all readers
        ''' use. Each value must stay spelled exactly like the column the procedure returns.
        ''' Otherwise a lookup by that name finds no column.
        ''' </summary>
        Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public ISSELECTED As String = "ISSELECTED"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public OWNERCLIENTID As String = "OWNERCLIENTID"
        Public REPATASSETACTIONTEXT As String = "REPATASSETACTIONTEXT"
        Public REPATASSETACTIONTEXTID As String = "REPATASSETACTIONTEXTID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public SHORTREPATASSETACTIONTEXT As String = "SHORTREPATASSETACTIONTEXT"
        Public SUGGESTEDSERVICECONTRACTID As String = "SUGGESTEDSERVICECONTRACTID"
    End Module
End Namespace
