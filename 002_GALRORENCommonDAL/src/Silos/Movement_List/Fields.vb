' Gives a fixed string for each column or filter key of movement list data, where every value is
' spelled exactly like its own identifier. The module only holds these strings, so code elsewhere
' can refer to a field by a member name instead of a literal.
Namespace Silos.Movement_List

    ''' <summary>
    ''' A Module's members are shared and can be used without qualifying them by the module name
    ''' anywhere the namespace is imported.
    ''' </summary>
    Public Module Fields

        Public ASSETID As String = "ASSETID"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public FROMSTOCKLOCATIONFULLNAME As String = "FROMSTOCKLOCATIONFULLNAME"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public MOVEMENTID As String = "MOVEMENTID"
        Public MOVEMENTTYPEID As String = "MOVEMENTTYPEID"
        Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"
        Public FROMLOCATIONID As String = "FROMLOCATIONID"
        Public CHARGEABLEDISPATCHORDERID As String = "CHARGEABLEDISPATCHORDERID"
        Public CHARGEABLEDISPATCHORDERNO As String = "CHARGEABLEDISPATCHORDERNO"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public ADDEDBYUID As String = "ADDEDBYUID"
        ''' <summary>
        ''' The two FILTER names stand next to the FULLNAME location columns as separate keys with
        ''' their own strings.
        ''' </summary>
        Public FILTERFROMSTOCKLOCATIONNAME As String = "FILTERFROMSTOCKLOCATIONNAME"
        Public FILTERTOSTOCKLOCATIONNAME As String = "FILTERTOSTOCKLOCATIONNAME"
        ''' <summary>
        ''' The value repeats the identifier's spelling exactly, so any lookup by this key must use
        ''' the same spelling.
        ''' </summary>
        Public ADDEDBYUSERINITALS As String = "ADDEDBYUSERINITALS"
        Public HASSTOCKTAKEID As String = "HASSTOCKTAKEID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKEREF As String = "STOCKTAKEREF"
        Public COMPOSITEOWNERCLIENTID As String = "COMPOSITEOWNERCLIENTID"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
        Public RETURNREASONID As String = "RETURNREASONID"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public MODELGROUPID As String = "MODELGROUPID"
        Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"

    End Module

End Namespace
