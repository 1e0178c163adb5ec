' Holds upper-case field names for dispatch order data as public string values, one per member, so
' other code can refer to a column by member rather than by typing the literal. The values are
' module fields rather than constants, so each one is read at the moment it is used. Several names
' come in related groups: ID and display-name pairs, import counts and flags, and positive,
' negative and text variants of the same state.
Option Explicit On
Option Strict On

Namespace Silos.DispatchOrder
    Public Module Fields

        ''' <summary>
        ''' Each value spells its own member name exactly, so a rename must change both or lookups
        ''' by this name stop matching.
        ''' </summary>
        Public CLIENTPOREF As String = "CLIENTPOREF"
        ''' <summary>
        ''' The cache item's parameter is named DispatchOrderID in mixed case, so this name only
        ''' matches it where the comparison ignores case.
        ''' </summary>
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public DISPATCHTOCLIENTID As String = "DISPATCHTOCLIENTID"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public DISPATCHORDERTYPEID As String = "DISPATCHORDERTYPEID"
        Public NOTES As String = "NOTES"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public DISPATCHORDERSTATUSNAME As String = "DISPATCHORDERSTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public ISCANCELLED As String = "ISCANCELLED"
        Public DISPATCHORDERNOTEXT As String = "DISPATCHORDERNOTEXT"
        Public DISPATCHTOADDRESSID As String = "DISPATCHTOADDRESSID"
        Public DISPATCHTOFULLADDRESS As String = "DISPATCHTOFULLADDRESS"
        ''' <summary>
        ''' Names such as CONSIGNMENTCLIENTNAME and DISPATCHTOCLIENTNAME sit beside the matching ID
        ''' entries above as separate keys, not as replacements for them.
        ''' </summary>
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public DISPATCHTOCLIENTNAME As String = "DISPATCHTOCLIENTNAME"
        Public DISPATCHORDERFILECOUNT As String = "DISPATCHORDERFILECOUNT"
        Public ISSINGLE As String = "ISSINGLE"
        Public SUBTITLETEXT As String = "SUBTITLETEXT"
        Public LASTDISPATCHEDDATETIME As String = "LASTDISPATCHEDDATETIME"
        Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
        Public DISPATCHAPPROVEDASSETCOUNT As String = "DISPATCHAPPROVEDASSETCOUNT"
        Public DISPATCHEDASSETCOUNT As String = "DISPATCHEDASSETCOUNT"
        ''' <summary>
        ''' The dispatch order import group has two counts and four HAS flags, and
        ''' HASDISPATCHORDERIMPORT and HASNODISPATCHORDERIMPORT are separate entries rather than one
        ''' flag and its negation.
        ''' </summary>
        Public DISPATCHORDERIMPORT_INVALIDCOUNT As String = "DISPATCHORDERIMPORT_INVALIDCOUNT"
        Public DISPATCHORDERIMPORT_VALIDCOUNT As String = "DISPATCHORDERIMPORT_VALIDCOUNT"
        Public HASDISPATCHORDERIMPORT As String = "HASDISPATCHORDERIMPORT"
        Public HASINVALIDIMPORT As String = "HASINVALIDIMPORT"
        Public HASNODISPATCHORDERIMPORT As String = "HASNODISPATCHORDERIMPORT"
        Public HASVALIDIMPORT As String = "HASVALIDIMPORT"
        Public ISSPECIFIEDSERIALNO As String = "ISSPECIFIEDSERIALNO"
        Public STOCKLOCATION_DISPATCHPALLETCOUNT As String = "STOCKLOCATION_DISPATCHPALLETCOUNT"
        Public STOCKLOCATION_STOCKCAGECOUNT As String = "STOCKLOCATION_STOCKCAGECOUNT"
        ''' <summary>
        ''' The positive and negative forms are distinct names, and AVAILABLETOPROCESSTEXT further
        ''' down completes the set.
        ''' </summary>
        Public ISAVAILABLETOPROCESS As String = "ISAVAILABLETOPROCESS"
        Public ISNOTAVAILABLETOPROCESS As String = "ISNOTAVAILABLETOPROCESS"
        Public DISPATCHORDERPRIORITYID As String = "DISPATCHORDERPRIORITYID"
        Public PICKEDPERCENT As String = "PICKEDPERCENT"
        Public CHARGEABLEMOVEMENTTEXT As String = "CHARGEABLEMOVEMENTTEXT"
        Public HASMOVEMENT As String = "HASMOVEMENT"
        Public HASACTIVEDISPATCHPALLET As String = "HASACTIVEDISPATCHPALLET"
        Public AVAILABLETOPROCESSTEXT As String = "AVAILABLETOPROCESSTEXT"
        Public MAXASSETCOUNT As String = "MAXASSETCOUNT"
        Public DISPATCHORDERFULLNAME As String = "DISPATCHORDERFULLNAME"
        Public DISPATCHLOADORDERCOUNT As String = "DISPATCHLOADORDERCOUNT"
        Public ISREPATRIATION As String = "ISREPATRIATION"
        Public OWNERCLIENTID As String = "OWNERCLIENTID"
        Public ISMIXEDREPATSTOCKCAGE As String = "ISMIXEDREPATSTOCKCAGE"
        Public PICKINGCOMPLETEDATE As String = "PICKINGCOMPLETEDATE"
        ''' <summary>
        ''' This undo group follows the same pattern as the import group above: HAS and HASNO flags,
        ''' valid and invalid flags, and two counts.
        ''' </summary>
        Public HASNOUNDODISPATCHAPPROVALIMPORT As String = "HASNOUNDODISPATCHAPPROVALIMPORT"
        Public HASUNDODISPATCHAPPROVALIMPORT As String = "HASUNDODISPATCHAPPROVALIMPORT"
        Public HASUNDODISPATCHAPPROVALIMPORT_INVALIDIMPORT As String = "HASUNDODISPATCHAPPROVALIMPORT_INVALIDIMPORT"
        Public HASUNDODISPATCHAPPROVALIMPORT_VALIDIMPORT As String = "HASUNDODISPATCHAPPROVALIMPORT_VALIDIMPORT"
        Public UNDODISPATCHAPPROVALIMPORT_INVALIDCOUNT As String = "UNDODISPATCHAPPROVALIMPORT_INVALIDCOUNT"
        Public UNDODISPATCHAPPROVALIMPORT_VALIDCOUNT As String = "UNDODISPATCHAPPROVALIMPORT_VALIDCOUNT"
        ''' <summary>
        ''' ISCOMPLETE, ISNOTCOMPLETE and COMPLETEDTEXT repeat the positive, negative and text trio
        ''' used for available-to-process.
        ''' </summary>
        Public ISCOMPLETE As String = "ISCOMPLETE"
        Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
        Public COMPLETEDTEXT As String = "COMPLETEDTEXT"
    End Module
End Namespace
