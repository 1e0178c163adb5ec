' Holds the string names used for the Asset_List silo, and each value is spelled exactly like its
' own identifier. Callers read these shared members instead of writing the literal text. Most
' entries come as ID and NAME pairs for the same item. Entries with a FILTER or IS prefix sit
' alongside plain item names in the same flat list.
Namespace Silos.Asset_List

    ''' <summary>
    ''' Members of a Module are shared without needing a qualifier. These are Public variables
    ''' rather than Const, so any code can reassign one at runtime and every later reader sees the
    ''' new text. For the same reason they cannot be used where a constant expression is required,
    ''' such as an attribute argument.
    ''' </summary>
    Public Module Fields

        Public ASSETID As String = "ASSETID"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public MODULESERIALNO As String = "MODULESERIALNO"
        Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        ''' <summary>
        ''' The FILTER prefix marks a separate entry from the plain ID of the same item, as with
        ''' FILTERASSETSTATUSID here and the ASSETSTATUSNAME entry above.
        ''' </summary>
        Public FILTERASSETSTATUSID As String = "FILTERASSETSTATUSID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public SALESORDERLINECOUNT As String = "SALESORDERLINECOUNT"
        Public BADGECLIENTID As String = "BADGECLIENTID"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public LABELCLIENTID As String = "LABELCLIENTID"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
        Public CRITICALFAILSERVICEITEMSHORTNOTES As String = "CRITICALFAILSERVICEITEMSHORTNOTES"
        ''' <summary>
        ''' ISINSTORAGE and ISNOTINSTORAGE are two distinct names, not one flag with an inverted
        ''' value.
        ''' </summary>
        Public ISINSTORAGE As String = "ISINSTORAGE"
        Public ISNOTINSTORAGE As String = "ISNOTINSTORAGE"
        Public SALESORDERID As String = "SALESORDERID"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public LASTPROCESSEDTEXT As String = "LASTPROCESSEDTEXT"
        Public FILTERSERVICETYPEID As String = "FILTERSERVICETYPEID"
        Public HASNOMANUFACTUREYEAR As String = "HASNOMANUFACTUREYEAR"
        Public CRITICALFAILURECATEGORYID As String = "CRITICALFAILURECATEGORYID"
        Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
        ''' <summary>
        ''' The INSTOCK names join the stock area (handling unit, stock cage, stock location,
        ''' dispatch pallet) and the attribute into a single uppercase token.
        ''' </summary>
        Public INSTOCKHANDLINGUNITSTOCKLOCATIONNAME As String = "INSTOCKHANDLINGUNITSTOCKLOCATIONNAME"
        Public INSTOCKSTOCKCAGESTOCKLOCATIONID As String = "INSTOCKSTOCKCAGESTOCKLOCATIONID"
        Public INSTOCKSTOCKLOCATIONSTOCKLOCATIONID As String = "INSTOCKSTOCKLOCATIONSTOCKLOCATIONID"
        Public INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME As String = "INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public FILTERASSETMATCHTYPEID As String = "FILTERASSETMATCHTYPEID"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public INSTOCKDISPATCHPALLETSTOCKLOCATIONID As String = "INSTOCKDISPATCHPALLETSTOCKLOCATIONID"
        Public ISDISPATCHLAYER As String = "ISDISPATCHLAYER"
        Public ISINSTOCKANDDISPATCHLAYERORSTOCKLAYER As String = "ISINSTOCKANDDISPATCHLAYERORSTOCKLAYER"
        Public ISSTOCKLAYER As String = "ISSTOCKLAYER"
        Public INSTOCKSTOCKLOCATIONNAME As String = "INSTOCKSTOCKLOCATIONNAME"
        Public INSTOCKSTOCKLOCATIONNO As String = "INSTOCKSTOCKLOCATIONNO"
        Public COMPOSITEOWNERCLIENTID As String = "COMPOSITEOWNERCLIENTID"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
        Public RETURNREASONID As String = "RETURNREASONID"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public MODELGROUPID As String = "MODELGROUPID"
        Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
        ''' <summary>
        ''' New entries need matching value text, because callers get only the string and never the
        ''' member name.
        ''' </summary>
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"


    End Module

End Namespace
