' Names the result columns of the asset check-in list as module-level strings, so code in this
' namespace, such as the row filter in CacheItem.ApplyLinq, can read a column by name without
' repeating literals. Each value equals its member name.
Namespace Silos.AssetCheckIn_List
    Public Module Fields
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public ASSETCHECKINID As String = "ASSETCHECKINID"
        ''' <summary>
        ''' ApplyLinq reads this column, together with BADGECLIENTID, LABELCLIENTID, ASSETTYPEID and
        ''' SALESORDERID, as a nullable integer. These are Public variables rather than constants.
        ''' </summary>
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGE As String = "BADGE"
        Public BADGECLIENTID As String = "BADGECLIENTID"
        Public DELIVERYPALLETSTOCKLOCATIONNAME As String = "DELIVERYPALLETSTOCKLOCATIONNAME"
        Public LABEL As String = "LABEL"
        Public LABELCLIENTID As String = "LABELCLIENTID"
        Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public MODULESERIALNO As String = "MODULESERIALNO"
        Public UNIQUEIDENTIFIER As String = "UNIQUEIDENTIFIER"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public ISNOTSUCCESS As String = "ISNOTSUCCESS"
        Public ASSETMODEL As String = "ASSETMODEL"
        Public MANUFACTURER As String = "MANUFACTURER"
        Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
        Public SHORTWARNINGMESSAGE As String = "SHORTWARNINGMESSAGE"
        Public SALESORDERID As String = "SALESORDERID"
        Public LANENO As String = "LANENO"
        Public CONVEYORSTATUSNAME As String = "CONVEYORSTATUSNAME"
        Public FILTERCONVEYORSTATUSID As String = "FILTERCONVEYORSTATUSID"
        Public HASATTACHEDASSET As String = "HASATTACHEDASSET"

    End Module
End Namespace
