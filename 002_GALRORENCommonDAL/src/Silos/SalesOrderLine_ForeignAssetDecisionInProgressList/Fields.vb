' Names the columns of the procedure's result set as public string fields of a module, so code in
' this namespace can use them unqualified. ApplyLinq reads ASSETMODELID, ASSETTYPEID,
' FOREIGNASSETACTIONTEXTID and COMPOSITEBADGELABELCLIENTID through row.Field. Each of these values
' must equal a column name the procedure returns, or filtering fails with the wrapped exception.
Namespace Silos.SalesOrderLine_ForeignAssetDecisionInProgressList

    Public Module Fields
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        ''' <summary>
        ''' Not read by ApplyLinq, because rows are already limited to one consignment client when
        ''' loaded.
        ''' </summary>
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public FOREIGNASSETACTIONTEXT As String = "FOREIGNASSETACTIONTEXT"
        Public FOREIGNASSETACTIONTEXTID As String = "FOREIGNASSETACTIONTEXTID"
        Public ISSELECTED As String = "ISSELECTED"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SHORTFOREIGNASSETACTIONTEXT As String = "SHORTFOREIGNASSETACTIONTEXT"
        Public SUGGESTEDSERVICECONTRACTID As String = "SUGGESTEDSERVICECONTRACTID"
        Public COMPOSITEBADGELABELCLIENTID As String = "COMPOSITEBADGELABELCLIENTID"
    End Module

End Namespace
