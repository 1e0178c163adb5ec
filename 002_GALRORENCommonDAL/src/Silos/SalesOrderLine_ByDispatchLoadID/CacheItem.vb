' Holds one cached result set for the sales-order-line-by-dispatch-load query, together with the
' four nullable IDs used to request it. SQLParameters turns those IDs into stored-procedure input
' parameters. ApplyLinq builds a filtered copy of the cached MasterData for a narrower request and
' carries over the base CacheItem bookkeeping fields, so the copy can stand in for the original.
' ApplyLinq leaves the cached item itself unchanged.
Namespace Silos.SalesOrderLine_ByDispatchLoadID
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property AssetModelID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property DispatchLoadID As Integer?
    Public Property DispatchToClientID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Each read builds a new list of new parameter objects. All four are Int inputs in the
            ' order the IDs are declared, and a Nothing ID is passed to CreateParameter as is.
            Dim newSQLParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                Helpers.ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID),
                Helpers.ParameterHelper.CreateParameter("DispatchToClientID", SqlDbType.Int, ParameterDirection.Input, DispatchToClientID)
            }
            Return newSQLParameters
        End Get
    End Property

    ''' <summary>
    ''' Returns the current SQL parameters value as a list of parameters that DataTable.LINQ operators can use in a where clause
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim newSQLParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            newSQLParameters.AddRange(SQLParameters)
            Return newSQLParameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(AssetModelID As Integer?, AssetTypeID As Integer?, DispatchLoadID As Integer?, DispatchToClientID As Integer?)
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.DispatchLoadID = DispatchLoadID
        Me.DispatchToClientID = DispatchToClientID
    End Sub

    ''' <summary>
    ''' Clones the current cache item and returns it, applying the supplied LINQ parameters in the process.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Integer?, AssetTypeID As Integer?, DispatchToClientID As Integer?) As CacheItem
        ' The clone starts with all four stored IDs, and then the arguments overwrite the three
        ' filter IDs. DispatchLoadID is kept from the cached item and is never used as a filter.
        Dim i As New CacheItem(Me.AssetModelID, Me.AssetTypeID, Me.DispatchLoadID, Me.DispatchToClientID)
        i.AssetModelID = AssetModelID
        i.AssetTypeID = AssetTypeID
        i.DispatchToClientID = DispatchToClientID

        i.CacheItemID = Me.CacheItemID
        i.CacheExpiryMins = Me.CacheExpiryMins
        i.ExpiryDateTime = Me.ExpiryDateTime
        i.ProcName = Me.ProcName
        i.RootName = Me.RootName
        i.RootDisplayName = Me.RootDisplayName
        i.IsMaxRows = Me.IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim dr As IEnumerable(Of DataRow)
            Try
                ' A row passes a filter when that argument is Nothing or equals the row's column.
                ' For example, AssetTypeID 3 with the other two arguments Nothing keeps only rows
                ' whose ASSETTYPEID is 3.
                dr = (From row In MasterData Where (row.Field(Of Integer?)(Fields.ASSETMODELID) = i.AssetModelID OrElse i.AssetModelID Is Nothing) AndAlso (row.Field(Of Integer?)(Fields.ASSETTYPEID) = i.AssetTypeID OrElse i.AssetTypeID Is Nothing) AndAlso (row.Field(Of Integer?)(Fields.DISPATCHTOCLIENTID) = i.DispatchToClientID OrElse i.DispatchToClientID Is Nothing) Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SalesOrderLine_ByDispatchLoadID", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone produces
            ' an empty table with the same columns instead.
            If Not dr Is Nothing AndAlso dr.Count > 0 Then
                i.MasterData = dr.CopyToDataTable
            Else
                i.MasterData = MasterData.Clone
            End If
        Else
            i.MasterData = MasterData.Copy
        End If

        Return i
    End Function

End Class
End Namespace
