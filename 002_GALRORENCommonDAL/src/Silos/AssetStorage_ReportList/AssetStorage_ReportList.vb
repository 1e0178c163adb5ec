' Holds one cached result of the asset storage report list together with the five inputs it was
' loaded for: date range, asset model, asset type and consignment client. SQLParameters turns
' those inputs into stored-procedure parameters. ApplyLinq lets one loaded table answer narrower
' model and type requests by filtering MasterData in memory into a new item. Fields supplies the
' column names that filter reads.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.AssetStorage_ReportList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property FromDate() As Nullable(Of Date)
    Public Property ToDate() As Nullable(Of Date)
    Public Property AssetModelID() As Nullable(Of Integer)
    Public Property AssetTypeID() As Nullable(Of Integer)
    Public Property ConsignmentClientID() As Nullable(Of Integer)

    ''' <summary>
    ''' Builds a new list on every read from the current property values, in the fixed order
    ''' FromDate, ToDate, AssetModelID, AssetTypeID, ConsignmentClientID.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate),
                                                  ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate),
                                                  ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                                                  ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                                                  ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)}
        End Get
    End Property
    ''' <summary>
    ''' Returns a separate list with the same five entries as SQLParameters; ApplyLinq filters only
    ''' when this list is not empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim linqPrameters As New List(Of SqlClient.SqlParameter)
            linqPrameters.AddRange(SQLParameters)
            Return linqPrameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(FromDate As Nullable(Of Date), ToDate As Nullable(Of Date), AssetModelID As Nullable(Of Integer), AssetTypeID As Nullable(Of Integer), ConsignmentClientID As Nullable(Of Integer))
        Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
    End Sub

    ''' <summary>
    ''' Returns a new item and leaves this one and its MasterData unchanged; dates and client come
    ''' from this item, while the two arguments replace its model and type. Example: an item loaded
    ''' with no model filter, asked for AssetModelID 5, returns only the rows whose ASSETMODELID is
    ''' 5.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Nullable(Of Integer), AssetTypeID As Nullable(Of Integer)) As CacheItem
        Dim item As New CacheItem(FromDate, ToDate, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID)
        'Apply any filters here
        item.AssetModelID = AssetModelID
        item.AssetTypeID = AssetTypeID
        'Additional Info
        item.CacheItemID = CacheItemID
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredData As IEnumerable(Of DataRow)
            ' A filter left as Nothing matches every row; a filter that is set keeps only rows
            ' whose column equals it, so rows holding null in that column drop out.
            Try
                'Apply any filters here
                filteredData = (From row In MasterData.AsEnumerable
                               Where (If(item.AssetModelID IsNot Nothing, row.Field(Of Integer?)(Fields.ASSETMODELID) = item.AssetModelID, True)) AndAlso (If(item.AssetTypeID IsNot Nothing, row.Field(Of Integer?)(Fields.ASSETTYPEID) = item.AssetTypeID, True))
                               Select row).ToList()
            Catch ex As Exception
                ' Any failure, such as a missing column or a non-integer value, is wrapped with
                ' the report name and kept as the inner exception.
                Throw New Exception("Linq filtering exception for AssetStorage_ReportList", ex)
            End Try
            ' CopyToDataTable cannot build a table from an empty sequence, so when nothing
            ' matches, Clone supplies an empty table with the same columns.
            If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                item.MasterData = filteredData.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so the result never shares a table with the
            ' cached item.
            item.MasterData = MasterData.Copy
        End If

        Return item
    End Function

End Class
''' <summary>
''' Column names of the report's result set; the filter above reads only ASSETMODELID and
''' ASSETTYPEID.
''' </summary>
Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CHECKEDINDATETIME As String = "CHECKEDINDATETIME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public STORAGEDAYCOUNT As String = "STORAGEDAYCOUNT"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
End Module
End Namespace
