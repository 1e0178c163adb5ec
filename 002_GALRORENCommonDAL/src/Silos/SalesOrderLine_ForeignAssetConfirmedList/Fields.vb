' Column-name strings for rows of the confirmed foreign-asset list. CacheItem.ApplyLinq reads
' ASSETSERIALNO, ASSETTYPEID, CONSIGNMENTCLIENTID, LOCATIONID, SALESORDERID and
' FOREIGNASSETSTATUSID through this module. These are public fields, not constants, so code that
' reassigns one changes the column looked up everywhere the name is used.
Namespace Silos.SalesOrderLine_ForeignAssetConfirmedList

    Public Module Fields

        Public ASSETID As String = "ASSETID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        ''' <summary>
        ''' ApplyLinq compares this column upper-cased, so the stored case does not affect matching.
        ''' </summary>
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        ''' <summary>
        ''' The filter in ApplyLinq does not read this column.
        ''' </summary>
        Public ORIGINATORCLIENTID As String = "ORIGINATORCLIENTID"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public FOREIGNASSETSTATUSID As String = "FOREIGNASSETSTATUSID"
        Public FOREIGNASSETSTATUSNAME As String = "FOREIGNASSETSTATUSNAME"
        Public DESTRUCTIONAPPROVEDDATETIME As String = "DESTRUCTIONAPPROVEDDATETIME"
        Public DISPATCHAPPROVEDDATETIME As String = "DISPATCHAPPROVEDDATETIME"
        Public FOREIGNASSETORIGINATORCLIENTEMAILSENTDATETIME As String = "FOREIGNASSETORIGINATORCLIENTEMAILSENTDATETIME"
        Public MODULESERIALNO As String = "MODULESERIALNO"
        Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
        Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
		Public LOCATIONNAME As String = "LOCATIONNAME"

    End Module

End Namespace
