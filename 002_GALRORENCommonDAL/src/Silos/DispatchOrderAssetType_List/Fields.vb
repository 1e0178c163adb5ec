Namespace Silos.DispatchOrderAssetType_List

''' <summary>
''' Column-name keys for DispatchOrderAssetType_List rows; each value must equal a column name in
''' the procedure's result.
''' </summary>
Public Module Fields

    ''' <summary>
    ''' Each value spells its field name exactly; these are assignable Public fields rather than
    ''' Const, so code anywhere in the program that reassigns one changes the column every later
    ''' lookup by that key reads.
    ''' </summary>
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public DISPATCHAPPROVEDASSETCOUNT As String = "DISPATCHAPPROVEDASSETCOUNT"
    Public DISPATCHEDASSETCOUNT As String = "DISPATCHEDASSETCOUNT"
    Public DISPATCHORDERASSETTYPEID As String = "DISPATCHORDERASSETTYPEID"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public HASSALESORDERLINE As String = "HASSALESORDERLINE"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public MAXASSETCOUNT As String = "MAXASSETCOUNT"
    Public REMAININGASSETCOUNT As String = "REMAININGASSETCOUNT"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    ''' <summary>
    ''' The three keys from here on break the alphabetical order of those above; a key's place in
    ''' this list has no effect on lookups, which go by its string alone.
    ''' </summary>
    Public ONLOADASSETCOUNT As String = "ONLOADASSETCOUNT"
    Public ONPALLETASSETCOUNT As String = "ONPALLETASSETCOUNT"
    Public HASREMAININGASSET As String = "HASREMAININGASSET"

End Module

End Namespace
