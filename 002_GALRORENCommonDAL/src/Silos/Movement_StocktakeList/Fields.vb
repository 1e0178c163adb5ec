' Holds the column names of stocktake movement list rows as public string fields, each equal to
' its own identifier. Code that reads DataRow fields can then refer to one shared name instead of
' repeating literals.
Namespace Silos.Movement_StocktakeList

  Public Module Fields

    ''' <summary>
    ''' A field lookup uses the string value, not the identifier. Changing a value here changes the
    ''' column that every caller reads, while renaming an identifier only breaks callers at compile
    ''' time.
    ''' </summary>
    Public ADDEDBYUSERINITALS As String = "ADDEDBYUSERINITALS"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public FROMSTOCKLOCATIONFULLNAME As String = "FROMSTOCKLOCATIONFULLNAME"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public MOVEMENTID As String = "MOVEMENTID"
    Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public STOCKTAKEID As String = "STOCKTAKEID"
    Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
    Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
    Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"

  End Module

End Namespace
