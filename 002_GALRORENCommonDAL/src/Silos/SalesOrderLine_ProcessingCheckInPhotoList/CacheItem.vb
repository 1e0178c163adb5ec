' Holds the filter values of one request, turns them into the stored procedure's parameters and
' narrows cached rows. API.Get builds one item per request. After a fetch or a cache hit, it calls
' ApplyLinq on the chosen item, which returns a new item holding only the matching rows and the
' caller's ID filters.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ProcessingCheckInPhotoList
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"
    ''' <summary>
    ''' Nothing in an ID filter means that field is not filtered in ApplyLinq, and a cache item with
    ''' such a filter is treated by API.Get as holding every value of it.
    ''' </summary>
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property AssetModelID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property ConsignmentClientID As Integer?
    Public Property ServiceContractID As Integer?
    Public Property ServiceTypeID As Integer?

#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(
        DateFrom As Date?,
        DateTo As Date?,
        AssetModelID As Integer?,
        AssetTypeID As Integer?,
        ConsignmentClientID As Integer?,
        ServiceContractID As Integer?,
        ServiceTypeID As Integer?
    )
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.ServiceContractID = ServiceContractID
        Me.ServiceTypeID = ServiceTypeID
    End Sub
#End Region

#Region "SQL Parameters"
    ''' <summary>
    ''' Built fresh on each read, with seven input parameters. SqlDbType.Date sends only the date
    ''' part of DateFrom and DateTo.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
            }
        End Get
    End Property
#End Region

#Region "Linq Parameters"
    ''' <summary>
    ''' A copy of the SQL parameters; ApplyLinq only checks that the list is non-empty before
    ''' filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim L As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            L.AddRange(SQLParameters)
            Return L
        End Get
    End Property
#End Region

#Region "Linq Filters"
    ''' <summary>
    ''' Linq filtering so multiple formats of data don't have to be stored in the cache
    ''' 
    ''' This is called from the API when the cache data have been successfully retrieved.
    ''' Only the ID-type parameters are needed, not the date parameters.
    ''' </summary>
    Public Function ApplyLinq(
        AssetModelID As Integer?,
        AssetTypeID As Integer?,
        ServiceContractID As Integer?,
        ServiceTypeID As Integer?
        ) As CacheItem

        ' Starts from this item's values, then the four ID filters are overwritten with the
        ' caller's, so the result describes the request rather than the wider cached query.
        ApplyLinq = New CacheItem(
            DateFrom,
            DateTo,
            Me.AssetModelID,
            Me.AssetTypeID,
            ConsignmentClientID,
            Me.ServiceContractID,
            Me.ServiceTypeID
            )
        With ApplyLinq

            .AssetModelID = AssetModelID
            .AssetTypeID = AssetTypeID
            .ServiceContractID = ServiceContractID
            .ServiceTypeID = ServiceTypeID

            ' Cache metadata is carried over so the returned item reports the same ID, expiry and
            ' truncation state as its cached source.
            .CacheItemID = CacheItemID
            .CacheExpiryMins = CacheExpiryMins
            .ExpiryDateTime = ExpiryDateTime
            .ProcName = ProcName
            .RootName = RootName
            .RootDisplayName = RootDisplayName
            .IsMaxRows = Me.IsMaxRows

            Dim FilteredData As IEnumerable(Of DataRow)

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Try
                    ' Each unset filter passes every row. For example, with AssetTypeID 5 and the
                    ' rest Nothing, only rows whose ASSETTYPEID column equals 5 are kept.
                    FilteredData = (
                        From row In MasterData
                        Where
                        (.AssetModelID.HasValue = False OrElse (row.Field(Of Integer?)(Fields.ASSETMODELID) = .AssetModelID)) AndAlso
                        (.AssetTypeID.HasValue = False OrElse (row.Field(Of Integer?)(Fields.ASSETTYPEID) = .AssetTypeID)) AndAlso
                        (.ServiceContractID.HasValue = False OrElse (row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = .ServiceContractID)) AndAlso
                        (.ServiceTypeID.HasValue = False OrElse (row.Field(Of Integer?)(Fields.SERVICETYPEID) = .ServiceTypeID))
                        Select row
                        ).ToList()
                Catch ex As Exception
                    ' The original error is kept as the inner exception, and the message names
                    ' this result set.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_ProcessingCheckInPhotoList", ex)
                End Try

                ' The query has already run where it was built, inside the Try. CopyToDataTable throws
                ' on an empty sequence, so an empty result gets Clone instead: same columns, no
                ' rows.
                If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
                    ' CopyToDataTable builds a new table, so changes to the returned data do not
                    ' reach the cached MasterData.
                    .MasterData = FilteredData.CopyToDataTable
                Else
                    .MasterData = MasterData.Clone
                End If

            Else
                ' Copy duplicates both structure and rows, which again keeps the caller's table
                ' apart from the cache.
                .MasterData = MasterData.Copy
            End If


        End With
        Return ApplyLinq

    End Function
#End Region

End Class
End Namespace
