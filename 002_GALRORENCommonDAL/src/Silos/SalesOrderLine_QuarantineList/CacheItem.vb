' Holds the single consignment client filter for the quarantine list query, together with the rows
' cached for it. SQLParameters supplies the stored procedure input. ApplyLinq builds a separate
' item for a requested client: it copies the cache metadata and narrows MasterData in memory, so
' the cached table stays unchanged.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_QuarantineList

''' <summary>
''' CacheItem
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ConsignmentClientID As System.Nullable(Of Int32)

    ''' <summary>
    ''' Overloads hides the base member by name, and each read creates a new parameter object so
    ''' that it can join another command.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
                {
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
                }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim values As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            values.AddRange(SQLParameters)
            Return values
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal ConsignmentClientID As System.Nullable(Of Int32))
        Me.ConsignmentClientID = ConsignmentClientID
    End Sub

    ''' <summary>
    ''' Example: a cached item with client Nothing, asked for client 7, yields only the rows with
    ''' client 7; asked for Nothing, it yields every row.
    ''' </summary>
    Public Function ApplyLinq(ByVal ConsignmentClientID As System.Nullable(Of Int32)) As CacheItem

        ' This item's client is passed in only to be overwritten by the requested one.
        Dim NewCacheItem As New CacheItem(Me.ConsignmentClientID)

        NewCacheItem.ConsignmentClientID = ConsignmentClientID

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
                ' ToList runs the query here: column or type errors surface inside this Try, not
                ' at the Count below. Rows with a DBNull client id are dropped whenever a client is given.
                LinqResults = (From row In MasterData
                              Where (NewCacheItem.ConsignmentClientID Is Nothing OrElse row.Field(Of System.Nullable(Of Int32))(Fields.ConsignmentClientID) = NewCacheItem.ConsignmentClientID)
                              Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SalesOrderLine_QuarantineList", ex)
            End Try


            ' CopyToDataTable throws when there are no rows, so an empty match returns the
            ' MasterData schema through Clone.
            If LinqResults IsNot Nothing AndAlso LinqResults.Count > 0 Then
                NewCacheItem.MasterData = LinqResults.CopyToDataTable
            Else
                NewCacheItem.MasterData = MasterData.Clone
            End If

        Else

            ' Copy gives an independent table with both rows and schema.
            NewCacheItem.MasterData = MasterData.Copy

        End If

        Return NewCacheItem

    End Function


End Class

End Namespace
