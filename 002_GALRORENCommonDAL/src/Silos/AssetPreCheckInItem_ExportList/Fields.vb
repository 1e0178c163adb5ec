' Names the export list's result-set columns as strings, so CacheItem's row filter and other code
' can look up columns by these names.
Namespace Silos.AssetPreCheckInItem_ExportList
Public Module Fields
    ''' <summary>
    ''' ApplyLinq reads this and the other ID columns as Nullable(Of Integer), and reads
    ''' ASSETSERIALNO and TRACKINGCODE as String. The name, date and light columns are not used by
    ''' that filter.
    ''' </summary>
    Public ADDEDBYUID As String = "ADDEDBYUID"
    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETPRECHECKINITEMID As String = "ASSETPRECHECKINITEMID"
    Public ASSETPRECHECKINSTATUSNAME As String = "ASSETPRECHECKINSTATUSNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CHECKEDINBYUID As String = "CHECKEDINBYUID"
    Public CHECKEDINBYUSERDISPLAYNAME As String = "CHECKEDINBYUSERDISPLAYNAME"
    Public CHECKEDINDATETIME As String = "CHECKEDINDATETIME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public RETURNREASONID As String = "RETURNREASONID"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"
    Public TRACKINGCODE As String = "TRACKINGCODE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WORKREQATCHECKINISYES As String = "WORKREQATCHECKINISYES"
    ''' <summary>
    ''' This name is listed with the columns, but ApplyLinq never reads a column by it.
    ''' </summary>
    Public FILTERASSETPRECHECKINSTATUSID As String = "FILTERASSETPRECHECKINSTATUSID"
End Module
End Namespace
