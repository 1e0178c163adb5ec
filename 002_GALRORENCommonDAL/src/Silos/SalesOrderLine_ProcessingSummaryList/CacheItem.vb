' Holds the seven filter values for one summary query and its cached result rows, and builds on
' the framework cache item. SQLParameters turns the filters into stored procedure inputs, and
' LinqParameters copies that list only to gate the filtering in ApplyLinq. ApplyLinq makes a new
' item from a cached one. It keeps the date, client, contract and service type filters, swaps in
' the given asset model and type, copies the cache metadata, and narrows MasterData in memory to
' the rows that match those two ids, leaving the cached table unchanged.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ProcessingSummaryList

''' <summary>
''' CacheItem
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property DateFrom As System.Nullable(Of Date)
    Public Property DateTo As System.Nullable(Of Date)
    Public Property AssetModelID As System.Nullable(Of Int32)
    Public Property AssetTypeID As System.Nullable(Of Int32)
    Public Property ConsignmentClientID As System.Nullable(Of Int32)
    Public Property ServiceContractID As System.Nullable(Of Int32)
    Public Property ServiceTypeID As System.Nullable(Of Int32)

    ''' <summary>
    ''' Overloads hides the base member of the same name, so only code typed as this class sees
    ''' these seven parameters. Each read builds new SqlParameter objects, which matters because one
    ''' parameter can belong to only one command's collection.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
                {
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

    ''' <summary>
    ''' Copies SQLParameters into a separate list; with seven entries it is never empty, so
    ''' ApplyLinq takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim values As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            values.AddRange(SQLParameters)
            Return values
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal DateFrom As System.Nullable(Of Date), ByVal DateTo As System.Nullable(Of Date), ByVal AssetModelID As System.Nullable(Of Int32), ByVal AssetTypeID As System.Nullable(Of Int32), ByVal ConsignmentClientID As System.Nullable(Of Int32), ByVal ServiceContractID As System.Nullable(Of Int32), ByVal ServiceTypeID As System.Nullable(Of Int32))
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.ServiceContractID = ServiceContractID
        Me.ServiceTypeID = ServiceTypeID
    End Sub

    ''' <summary>
    ''' Example: a cached item with AssetModelID Nothing and AssetTypeID 3, called with 12 and
    ''' Nothing, yields an item with AssetModelID 12 and AssetTypeID Nothing whose rows are the
    ''' cached rows with asset model 12, whatever their asset type.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetModelID As System.Nullable(Of Int32), ByVal AssetTypeID As System.Nullable(Of Int32)) As CacheItem

        ' This item's asset ids go into the constructor only to be replaced just below; the other
        ' five filters carry over as they are.
        Dim NewCacheItem As New CacheItem(DateFrom, DateTo, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID, ServiceContractID, ServiceTypeID)

        NewCacheItem.AssetModelID = AssetModelID
        NewCacheItem.AssetTypeID = AssetTypeID

        ' Copying the id, expiry, procedure names and truncation flag keeps the result tied to the
        ' same cache entry.
        NewCacheItem.CacheItemID = CacheItemID
        NewCacheItem.CacheExpiryMins = CacheExpiryMins
        NewCacheItem.ExpiryDateTime = ExpiryDateTime
        NewCacheItem.ProcName = ProcName
        NewCacheItem.RootName = RootName
        NewCacheItem.RootDisplayName = RootDisplayName
        NewCacheItem.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim LinqResults As IEnumerable(Of DataRow)
            Try
                ' ToList runs the query here, so a missing column or a type mismatch is raised
                ' inside this Try, not at the Count below. A row whose id is DBNull
                ' compares as Nothing and is dropped when a filter is set.
                LinqResults = (From row In MasterData
                              Where (NewCacheItem.AssetModelID Is Nothing OrElse row.Field(Of System.Nullable(Of Int32))(Fields.AssetModelID) = NewCacheItem.AssetModelID) _
                                   AndAlso (NewCacheItem.AssetTypeID Is Nothing OrElse row.Field(Of System.Nullable(Of Int32))(Fields.AssetTypeID) = NewCacheItem.AssetTypeID)
                              Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SalesOrderLine_ProcessingSummaryList", ex)
            End Try


            ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone returns
            ' the MasterData columns with no rows.
            If LinqResults IsNot Nothing AndAlso LinqResults.Count > 0 Then
                NewCacheItem.MasterData = LinqResults.CopyToDataTable
            Else
                NewCacheItem.MasterData = MasterData.Clone
            End If

        Else

            ' Copy duplicates both schema and rows, so the caller still gets a table of its own.
            NewCacheItem.MasterData = MasterData.Copy

        End If

        Return NewCacheItem

    End Function


End Class

End Namespace
