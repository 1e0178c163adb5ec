' Carries the six-value key for a full-list request and builds the stored procedure parameters
' from it. It also makes filtered copies of the cached rows. API.Get stores one CacheItem per
' fetched result, then calls ApplyLinq with the current request's location ID, item status and
' location name. ApplyLinq copies the entry's metadata into a new item and filters MasterData into
' a new table, so the cached table itself is not changed. Fields names the columns that the filter
' reads.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.StocktakeAsset_FullList

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Together with the next five properties this forms the cache key. API.Get compares all
        ''' six of them to decide whether an entry can be reused.
        ''' </summary>
        Public Property IsCurrentUser As Boolean

        Public Property IsRecent As Boolean

        Public Property StocktakeStockLocationID As Integer?

        Public Property StocktakeID As Integer?

        Public Property StocktakeItemStatusID As Integer?

        Public Property StocktakeStockLocationName As String

        ''' <summary>
        ''' A new list is built on each read because a SqlParameter can sit in only one collection.
        ''' API.Get reads this property once for Parameters and once more for the command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                        ParameterHelper.CreateParameter("IsCurrentUser", SqlDbType.Bit, ParameterDirection.Input, IsCurrentUser),
                        ParameterHelper.CreateParameter("IsRecent", SqlDbType.Bit, ParameterDirection.Input, IsRecent),
                        ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID),
                        ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID),
                        ParameterHelper.CreateParameter("StocktakeItemStatusID", SqlDbType.Int, ParameterDirection.Input, StocktakeItemStatusID),
                        ParameterHelper.CreateParameter("StocktakeStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StocktakeStockLocationName)
                    }
            End Get
        End Property

        ''' <summary>
        ''' This copies SQLParameters, so it always holds six items and the filtering branch in
        ''' ApplyLinq always runs.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(IsCurrentUser As Boolean, IsRecent As Boolean, StocktakeStockLocationID As Integer?, StocktakeID As Integer?, StocktakeItemStatusID As Integer?, StocktakeStockLocationName As String)

            Me.IsCurrentUser = IsCurrentUser
            Me.IsRecent = IsRecent
            Me.StocktakeStockLocationID = StocktakeStockLocationID
            Me.StocktakeID = StocktakeID
            Me.StocktakeItemStatusID = StocktakeItemStatusID
            Me.StocktakeStockLocationName = StocktakeStockLocationName

        End Sub

        ''' <summary>
        ''' IsCurrentUser, IsRecent and StocktakeID come from this entry, since API.Get reuses only
        ''' entries where those three already equal the request. The other three filters come from
        ''' the arguments.
        ''' </summary>
        Public Function ApplyLinq(StocktakeStockLocationID As Integer?, StocktakeItemStatusID As Integer?, StocktakeStockLocationName As String) As CacheItem

            ' The constructor first receives this entry's filter values, and the With block then
            ' replaces them with the request's values. The result therefore describes the request
            ' while sharing the entry's ID, expiry and row-limit flag.
            Dim filteredCacheItem As New CacheItem(IsCurrentUser, IsRecent, Me.StocktakeStockLocationID, StocktakeID, Me.StocktakeItemStatusID, Me.StocktakeStockLocationName) With {
                    .StocktakeStockLocationID = StocktakeStockLocationID,
                    .StocktakeItemStatusID = StocktakeItemStatusID,
                    .StocktakeStockLocationName = StocktakeStockLocationName,
                    .CacheItemID = Me.CacheItemID,
                    .CacheExpiryMins = Me.CacheExpiryMins,
                    .ExpiryDateTime = Me.ExpiryDateTime,
                    .ProcName = Me.ProcName,
                    .RootName = Me.RootName,
                    .RootDisplayName = Me.RootDisplayName,
                    .IsMaxRows = Me.IsMaxRows
                }

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim filteredRows As IEnumerable(Of DataRow)

                ' ToList runs the lambda here, not during Count and CopyToDataTable below, so
                ' errors raised inside it are wrapped by this Catch, and the filter runs only
                ' once.
                Try

                    ' A filter of Nothing lets every row through; otherwise the row's column must
                    ' equal the request value. For names, a null column counts as an empty string
                    ' and both sides are upper-cased, so a filter of "bay 3" matches a row named
                    ' "BAY 3".
                    filteredRows = MasterData.AsEnumerable.Where(
                            Function(row As DataRow) As Boolean
                                Return _
                                    If(filteredCacheItem.StocktakeStockLocationID Is Nothing, True, If(Not filteredCacheItem.StocktakeStockLocationID.HasValue, False, row.Field(Of Integer?)(Fields.STOCKTAKESTOCKLOCATIONID) = filteredCacheItem.StocktakeStockLocationID)) _
                                    AndAlso If(filteredCacheItem.StocktakeItemStatusID Is Nothing, True, If(Not filteredCacheItem.StocktakeItemStatusID.HasValue, False, row.Field(Of Integer?)(Fields.STOCKTAKEITEMSTATUSID) = filteredCacheItem.StocktakeItemStatusID)) _
                                    AndAlso If(filteredCacheItem.StocktakeStockLocationName Is Nothing, True, If(row.Field(Of String)(Fields.STOCKTAKESTOCKLOCATIONNAME), "").ToUpper = filteredCacheItem.StocktakeStockLocationName.ToUpper)
                            End Function).Select(Function(row As DataRow) row).ToList()

                Catch ex As Exception
                    ' Errors from the predicate, such as a missing column or a wrong cast, are
                    ' rethrown with the original exception kept as InnerException.
                    Throw New Exception("Linq filtering exception for StocktakeAsset_FullList", ex)
                End Try

                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    ' CopyToDataTable writes the matching rows into a new table, so later edits to
                    ' the result do not touch the cached MasterData.
                    filteredCacheItem.MasterData = filteredRows.CopyToDataTable
                Else
                    ' CopyToDataTable fails on an empty sequence, so Clone is used instead to
                    ' return the same columns with no rows.
                    filteredCacheItem.MasterData = MasterData.Clone
                End If

            Else

                ' Copy keeps both the schema and all rows in a separate table.
                filteredCacheItem.MasterData = MasterData.Copy

            End If

            Return filteredCacheItem

        End Function

    End Class

    ''' <summary>
    ''' Column names for the full-list rows. STOCKTAKESTOCKLOCATIONID, STOCKTAKEITEMSTATUSID and
    ''' STOCKTAKESTOCKLOCATIONNAME are the columns that ApplyLinq reads.
    ''' </summary>
    Public Module Fields
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public ASSETID As String = "ASSETID"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public COMPOSITESTOCKTAKEASSETID As String = "COMPOSITESTOCKTAKEASSETID"
        Public ISCURRENTUSER As String = "ISCURRENTUSER"
        Public ISRECENT As String = "ISRECENT"
        Public STOCKTAKEASSETID As String = "STOCKTAKEASSETID"
        Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
        Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public ADDEDBYUSERINITIALS As String = "ADDEDBYUSERINITIALS"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public RESORTSTOCKLAYERSTOCKLOCATIONFULLNAME As String = "RESORTSTOCKLAYERSTOCKLOCATIONFULLNAME"
        Public HASNORESORT As String = "HASNORESORT"
        Public HASRESORT As String = "HASRESORT"
        Public EXPECTEDSTOCKLAYERSTOCKLOCATIONFULLNAME As String = "EXPECTEDSTOCKLAYERSTOCKLOCATIONFULLNAME"
        Public STOCKTAKEITEMSTATUSID As String = "STOCKTAKEITEMSTATUSID"
        Public FILEREFID As String = "FILEREFID"
        Public HASFILEREFID As String = "HASFILEREFID"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKTAKESTOCKLOCATIONNAME As String = "STOCKTAKESTOCKLOCATIONNAME"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public ISRESORTEDTODISPATCHPALLET As String = "ISRESORTEDTODISPATCHPALLET"
        Public ISEXPECTEDINDISPATCHPALLET As String = "ISEXPECTEDINDISPATCHPALLET"
        Public ISDISPATCHPALLET As String = "ISDISPATCHPALLET"
        Public ISNOTDISPATCHPALLET As String = "ISNOTDISPATCHPALLET"
        Public ISNOTEXPECTEDINDISPATCHPALLET As String = "ISNOTEXPECTEDINDISPATCHPALLET"
        Public ISNOTRESORTEDTODISPATCHPALLET As String = "ISNOTRESORTEDTODISPATCHPALLET"
        Public EXPECTEDSTOCKLOCATIONID As String = "EXPECTEDSTOCKLOCATIONID"
        Public RESORTSTOCKLOCATIONID As String = "RESORTSTOCKLOCATIONID"
        Public TEMPSTOCKLOCATIONFULLNAME As String = "TEMPSTOCKLOCATIONFULLNAME"
        Public TEMPSTOCKLOCATIONID As String = "TEMPSTOCKLOCATIONID"
    End Module

End Namespace
