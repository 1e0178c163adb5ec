Namespace Silos.AssetModel
''' <summary>
''' Column names read through DataRow.Field. They must match the columns in the asset model result
''' set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Keeps each asset model column name in one module-level string, spelled the same as its
    ''' field, so every DataRow.Field lookup uses one shared spelling.
    ''' </summary>
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public HASMODULESERIALNO As String = "HASMODULESERIALNO"
    Public HASASSETTYPEMODULESERIALNO As String = "HASASSETTYPEMODULESERIALNO"
    Public ISACTIVE As String = "ISACTIVE"
    Public ASSETMODELTEXT As String = "ASSETMODELTEXT"
    Public MANUFACTURERMODELCOUNT As String = "MANUFACTURERMODELCOUNT"
    Public HAZARDGROUPID As String = "HAZARDGROUPID"
    Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
    Public HASSMARTMETERGROUP As String = "HASSMARTMETERGROUP"
    ''' <summary>
    ''' These name columns sit beside the ID columns above, and a DataRow.Field lookup throws if the
    ''' result set lacks the named column.
    ''' </summary>
    Public HAZARDGROUPNAME As String = "HAZARDGROUPNAME"
    Public SMARTMETERGROUPNAME As String = "SMARTMETERGROUPNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
End Module
End Namespace
