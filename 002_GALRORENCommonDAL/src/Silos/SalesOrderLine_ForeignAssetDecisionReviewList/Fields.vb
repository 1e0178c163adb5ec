' Holds the column names of the review-list result table as string values, one per column.
' CacheItem passes these names to DataRow.Field to read the cells its filter compares, so each
' value must match a column name in the MasterData table.
Namespace Silos.SalesOrderLine_ForeignAssetDecisionReviewList
    ''' <summary>
    ''' Nine of these names are filter keys in ApplyLinq. The others, such as the name and text
    ''' columns, are never compared and simply travel with the copied rows.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETSTATUSID As String = "ASSETSTATUSID"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public DECISIONTEXT As String = "DECISIONTEXT"
        Public FOREIGNASSETACTIONTEXT As String = "FOREIGNASSETACTIONTEXT"
        Public FOREIGNASSETDECISIONBYUID As String = "FOREIGNASSETDECISIONBYUID"
        ''' <summary>
        ''' CacheItem has properties for this date and for the last-decision flag, yet ApplyLinq
        ''' filters on neither column.
        ''' </summary>
        Public FOREIGNASSETDECISIONDATE As String = "FOREIGNASSETDECISIONDATE"
        Public FOREIGNASSETDECISIONID As String = "FOREIGNASSETDECISIONID"
        Public FOREIGNASSETDECISIONNAME As String = "FOREIGNASSETDECISIONNAME"
        Public ISLASTFOREIGNASSETDECISION As String = "ISLASTFOREIGNASSETDECISION"
        Public LOCATIONID As String = "LOCATIONID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    End Module
End Namespace
