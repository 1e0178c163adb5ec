' Holds one audit trail query's parameters and builds the filtered copy that is handed back to
' callers. The two nullable IDs become the stored procedure's input parameters. ApplyLinq takes
' the full cached table and returns a new item with the same metadata, but only with rows for the
' requested sales order line and the web user's permitted client IDs.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Namespace Silos.SalesOrderLine_WebAuditTrail
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetID As Integer?
    Public Property SalesOrderLineID As Integer?
    ''' <summary>
    ''' Builds a new two-entry list on each read and passes Nothing IDs through to CreateParameter
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID),
                Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
                }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property
    Public Sub New()

    End Sub
    Public Sub New(AssetID As Integer?, SalesOrderLineID As Integer?)
        Me.AssetID = AssetID
        Me.SalesOrderLineID = SalesOrderLineID
    End Sub
    ''' <summary>
    ''' The new item keeps this item's AssetID but takes the caller's SalesOrderLineID. This lets a
    ''' cache entry covering every line of an asset be narrowed to one line.
    ''' </summary>
    Public Function ApplyLinq(SalesOrderLineID As Integer?, WebUID As Integer?) As CacheItem

        Dim item As CacheItem = New CacheItem(Me.AssetID, Me.SalesOrderLineID)
        item.SalesOrderLineID = SalesOrderLineID
        'Copy the Metadata to the new item
        item.CacheItemID = CacheItemID
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows
        'Client ID security
        Dim clientIDs As New List(Of Integer?)
        If WebUID.HasValue Then
            ' These are the distinct ClientIDs the user may see, read from row security. Without a
            ' WebUID the list stays empty and the client check is skipped.
            clientIDs = APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.ClientID)
        End If

        If Not WebUID Is Nothing OrElse (Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0) Then

            'Note that our LINQ query cannot use nullable types in the where clause, which is why we need to do the below switch
            Dim results As IEnumerable(Of DataRow)
            ' ToList forces the filter to run inside this Try, so any error raised in the lambda
            ' is wrapped below with the silo name.
            Try
                results = MasterData.AsEnumerable _
                                                              .Where(Function(row)
                                                                         ' Rows with a null ClientID pass the client check,
                                                                         ' and rows whose ClientID is missing from the user's
                                                                         ' list are dropped.
                                                                         If WebUID.HasValue Then
                                                                             If row.Field(Of Integer?)(Fields.ClientID) IsNot Nothing AndAlso
                                                                                 Not clientIDs.Contains(row.Field(Of Integer?)(Fields.ClientID)) Then
                                                                                 Return False
                                                                             End If
                                                                         End If


                                                                         ' When no line is requested, every row that passed
                                                                         ' the client check is kept.
                                                                         If item.SalesOrderLineID Is Nothing Then
                                                                             Return True
                                                                         ElseIf item.SalesOrderLineID Is Nothing Then
                                                                             Return False
                                                                         Else
                                                                             If row.Field(Of Integer?)(Fields.SalesOrderLineID) = item.SalesOrderLineID Then
                                                                                 Return True
                                                                             Else
                                                                                 Return False
                                                                             End If
                                                                         End If




                                                                     End Function _
                                                              ).Select(Function(row) row).ToList()

            Catch ex As Exception

                Throw New Exception("Linq filtering exception for SalesOrderLine_WebAuditTrail", ex)

            End Try


            ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead,
            ' which keeps the columns but no rows.
            If Not results Is Nothing AndAlso
                results.Count > 0 Then
                item.MasterData = results.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If

        Else
            ' With no filtering the whole table is copied, so the caller does not share the cached
            ' DataTable.
            item.MasterData = MasterData.Copy
        End If

        Return item
    End Function
End Class


End Namespace
