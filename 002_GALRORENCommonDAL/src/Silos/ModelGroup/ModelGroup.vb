' Holds the column names and filter values for model-group lookups, and narrows an already loaded
' model-group table in memory. A CacheItem carries nullable IDs and Boolean flags. SQLParameters
' turns them into stored-procedure inputs. ApplyLinq builds a new item with replacement filters
' and keeps only the rows of this item's MasterData that pass, reading values through the Fields
' column names. The source item is left unchanged, so one loaded table can be filtered several
' ways.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ModelGroup
''' <summary>
''' Column names that ApplyLinq uses to read DataRow values, so they must agree with the columns in
''' the loaded table.
''' </summary>
Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public MODELGROUPID As String = "MODELGROUPID"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public CLIENTID As String = "CLIENTID"
    Public ISFOREIGNASSETMODELGROUP As String = "ISFOREIGNASSETMODELGROUP"
    Public ISSERVICECONTRACTMODELGROUP As String = "ISSERVICECONTRACTMODELGROUP"
    Public ISREPATASSETMODELGROUP As String = "ISREPATASSETMODELGROUP"
    Public ISDEFAULT As String = "ISDEFAULT"
    Public ISACTIVE As String = "ISACTIVE"
End Module


''' <summary>
''' Filter state for one model-group query, plus the inherited MasterData table and cache fields
''' that ApplyLinq carries over to the items it creates.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetModelID As Integer?
    ''' <summary>
    ''' Nothing in these IDs means ApplyLinq applies no filter on that column.
    ''' </summary>
    Public Property ServiceContractID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property ClientID As Integer?
    ''' <summary>
    ''' For these flags, False means no filter and True keeps only rows whose column is True, so no
    ''' combination selects only the False rows.
    ''' </summary>
    Public Property IsForeignAssetModelGroup As Boolean
    Public Property IsServiceContractModelGroup As Boolean
    Public Property IsRepatAssetModelGroup As Boolean
    Public Property IsActive As Boolean
    ''' <summary>
    ''' Builds a fresh list of eight Input parameters on every read, Int for the IDs and Bit for the
    ''' flags, from the property values at that moment.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                ParameterHelper.CreateParameter("IsForeignAssetModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsForeignAssetModelGroup),
                ParameterHelper.CreateParameter("IsServiceContractModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsServiceContractModelGroup),
                ParameterHelper.CreateParameter("IsRepatAssetModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsRepatAssetModelGroup),
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
            }
        End Get
    End Property
	''' <summary>
	''' Returns a separate list holding the SQLParameters entries, so a caller can change it without
	''' affecting SQLParameters; ApplyLinq only checks that it has entries.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim c As New List(Of SqlParameter)
			c.AddRange(SQLParameters)
			Return c
		End Get
	End Property

	Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(AssetModelID As Integer?, ServiceContractID As Integer?, AssetTypeID As Integer?, ClientID As Integer?, IsForeignAssetModelGroup As Boolean, IsServiceContractModelGroup As Boolean, IsRepatAssetModelGroup As Boolean, IsActive As Boolean)
        MyBase.New()
        Me.AssetModelID = AssetModelID
        Me.ServiceContractID = ServiceContractID
        Me.AssetTypeID = AssetTypeID
        Me.ClientID = ClientID
        Me.IsForeignAssetModelGroup = IsForeignAssetModelGroup
        Me.IsServiceContractModelGroup = IsServiceContractModelGroup
        Me.IsRepatAssetModelGroup = IsRepatAssetModelGroup
        Me.IsActive = IsActive
    End Sub
    ''' <summary>
    ''' Returns a new item that keeps this item's AssetModelID, takes the other filters from the
    ''' arguments and copies the cache metadata, then fills its MasterData from this item's rows.
    ''' </summary>
    Public Function ApplyLinq(ServiceContractID As Integer?, AssetTypeID As Integer?, ClientID As Integer?, IsForeignAssetModelGroup As Boolean, IsServiceContractModelGroup As Boolean, IsRepatAssetModelGroup As Boolean, IsActive As Boolean) As CacheItem
        Dim newCacheItem As New CacheItem(Me.AssetModelID, Me.ServiceContractID, Me.AssetTypeID, Me.ClientID, Me.IsForeignAssetModelGroup, Me.IsServiceContractModelGroup, Me.IsRepatAssetModelGroup, Me.IsActive)
        newCacheItem.ServiceContractID = ServiceContractID
        newCacheItem.AssetTypeID = AssetTypeID
        newCacheItem.ClientID = ClientID
        newCacheItem.IsForeignAssetModelGroup = IsForeignAssetModelGroup
        newCacheItem.IsServiceContractModelGroup = IsServiceContractModelGroup
        newCacheItem.IsRepatAssetModelGroup = IsRepatAssetModelGroup
        newCacheItem.IsActive = IsActive
        ' Cache identity and expiry are carried over, so the filtered item reports the same cache
        ' entry as its source.
        newCacheItem.CacheItemID = Me.CacheItemID
        newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        newCacheItem.ProcName = Me.ProcName
        newCacheItem.RootName = Me.RootName
        newCacheItem.RootDisplayName = Me.RootDisplayName
        newCacheItem.IsMaxRows = Me.IsMaxRows
		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			Dim response As IEnumerable(Of DataRow)
			Try
                ' A filter passes when it is unset (Nothing or False) and otherwise requires the
                ' row value to match. For example, ClientID 7 with IsActive True keeps only rows
                ' with CLIENTID 7 and ISACTIVE True, while all IDs Nothing and all flags False
                ' keeps every row. ToList runs the query here, so errors from reading rows are
                ' raised inside this Try.
                response = Me.MasterData.AsEnumerable().Where(Function(row As DataRow) (newCacheItem.ServiceContractID Is Nothing OrElse newCacheItem.ServiceContractID = row.Field(Of Integer?)(Fields.SERVICECONTRACTID)) AndAlso (newCacheItem.AssetTypeID Is Nothing OrElse newCacheItem.AssetTypeID = row.Field(Of Integer?)(Fields.ASSETTYPEID)) AndAlso (newCacheItem.ClientID Is Nothing OrElse newCacheItem.ClientID = row.Field(Of Integer?)(Fields.CLIENTID)) AndAlso (newCacheItem.IsForeignAssetModelGroup = False OrElse (newCacheItem.IsForeignAssetModelGroup = True AndAlso row.Field(Of Boolean)(Fields.ISFOREIGNASSETMODELGROUP) = True)) AndAlso (newCacheItem.IsServiceContractModelGroup = False OrElse (newCacheItem.IsServiceContractModelGroup = True AndAlso row.Field(Of Boolean)(Fields.ISSERVICECONTRACTMODELGROUP) = True)) AndAlso (newCacheItem.IsRepatAssetModelGroup = False OrElse (newCacheItem.IsRepatAssetModelGroup = True AndAlso row.Field(Of Boolean)(Fields.ISREPATASSETMODELGROUP) = True)) AndAlso (newCacheItem.IsActive = False OrElse (newCacheItem.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = True))).Select(Function(row As DataRow) row).ToList()
            Catch ex As Exception
                ' Any filtering error is rethrown with the original kept as InnerException.
                Throw New Exception("Linq filtering exception for ModelGroup", ex)
			End Try
			' CopyToDataTable cannot take an empty sequence, so when nothing matches, Clone
			' supplies an empty table with the same columns.
			If response IsNot Nothing AndAlso response.Count > 0 Then
                newCacheItem.MasterData = response.CopyToDataTable() : Else : newCacheItem.MasterData = Me.MasterData.Clone() : End If
        Else
            ' Without parameters the whole table, schema and rows, is copied.
            newCacheItem.MasterData = Me.MasterData.Copy()
        End If
        Return newCacheItem
    End Function
End Class
End Namespace
