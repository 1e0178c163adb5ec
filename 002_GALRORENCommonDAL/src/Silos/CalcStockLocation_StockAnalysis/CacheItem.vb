' Carries the nine filter criteria for the CalcStockLocation_StockAnalysis procedure on top of the
' framework cache item's data and metadata. API.Get builds one item per request and turns its
' criteria into stored procedure parameters through SQLParameters. It caches the item it fetched,
' then calls ApplyLinq on the cached or fresh item. That returns a new item whose table holds just
' the rows for the request. In both cache matching and in-memory filtering, a criterion left as
' Nothing or False imposes no restriction.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace Silos.CalcStockLocation_StockAnalysis

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Each integer ID matches a row when it equals that row's column. Each Boolean flag
        ''' narrows the rows only when True, so False means any value, not only False.
        ''' </summary>
        Public Property ConsignmentClientID() As System.Nullable(Of Integer)
        Public Property HasMixedStatus As Boolean
        Public Property LocationID() As System.Nullable(Of Integer)
        Public Property ParentStockLocationStockLocationID() As System.Nullable(Of Integer)
        ''' <summary>
        ''' Compared in ApplyLinq as a whole value, ignoring case.
        ''' </summary>
        Public Property StockLocationName() As String
        Public Property AssetTypeID() As System.Nullable(Of Integer)
        Public Property IsAllDestructionApproved As Boolean
        Public Property IsAllDispatchApproved As Boolean
        Public Property HasAsset As Boolean

        ''' <summary>
        ''' Builds a new list of nine new parameters on each read, so every caller gets its own
        ''' objects to add to a command. Values are passed as they stand, including Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)() From {
                        ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                        ParameterHelper.CreateParameter("HasMixedStatus", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedStatus),
                        ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
                        ParameterHelper.CreateParameter("ParentStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.ParentStockLocationStockLocationID),
                        ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.StockLocationName),
                        ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                        ParameterHelper.CreateParameter("IsAllDestructionApproved", SqlDbType.Bit, ParameterDirection.Input, Me.IsAllDestructionApproved),
                        ParameterHelper.CreateParameter("IsAllDispatchApproved", SqlDbType.Bit, ParameterDirection.Input, Me.IsAllDispatchApproved),
                        ParameterHelper.CreateParameter("HasAsset", SqlDbType.Bit, ParameterDirection.Input, Me.HasAsset)
                }
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Holds the same nine entries as SQLParameters in a separate list, so ApplyLinq always
        ''' takes its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property


        ''' <summary>
        ''' Leaves every criterion unset, which both matching and filtering treat as no restriction.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal ConsignmentClientID As System.Nullable(Of Integer),
                       ByVal HasMixedStatus As Boolean,
                       ByVal LocationID As System.Nullable(Of Integer),
                       ByVal ParentStockLocationStockLocationID As System.Nullable(Of Integer),
                       ByVal StockLocationName As String,
                       ByVal AssetTypeID As System.Nullable(Of Integer),
                       ByVal IsAllDestructionApproved As Boolean,
                       ByVal IsAllDispatchApproved As Boolean,
                       ByVal HasAsset As Boolean
            )
            Me.ConsignmentClientID = ConsignmentClientID
            Me.HasMixedStatus = HasMixedStatus
            Me.LocationID = LocationID
            Me.ParentStockLocationStockLocationID = ParentStockLocationStockLocationID
            Me.StockLocationName = StockLocationName
            Me.AssetTypeID = AssetTypeID
            Me.IsAllDestructionApproved = IsAllDestructionApproved
            Me.IsAllDispatchApproved = IsAllDispatchApproved
            Me.HasAsset = HasAsset
        End Sub

        ''' <summary>
        ''' Returns a new item whose criteria are the arguments rather than this item's, and whose
        ''' MasterData is filtered from this item's table. This item and its table are left
        ''' unchanged. CacheItemID, expiry settings, procedure and root names, and IsMaxRows are
        ''' carried over so the result still describes its cached source.
        ''' </summary>
        Public Function ApplyLinq(
                ByVal ConsignmentClientID As System.Nullable(Of Integer),
                ByVal HasMixedStatus As Boolean,
                ByVal LocationID As System.Nullable(Of Integer),
                ByVal ParentStockLocationStockLocationID As System.Nullable(Of Integer),
                ByVal StockLocationName As String,
                ByVal AssetTypeID As System.Nullable(Of Integer),
                ByVal IsAllDestructionApproved As Boolean,
                ByVal IsAllDispatchApproved As Boolean,
                ByVal HasAsset As Boolean
         ) As CacheItem
            ' Seeded from this item, then each criterion is overwritten with the request's value
            ' below.
            Dim cacheItem As New CacheItem(Me.ConsignmentClientID, Me.HasMixedStatus, Me.LocationID, Me.ParentStockLocationStockLocationID, Me.StockLocationName, Me.AssetTypeID, Me.IsAllDestructionApproved, Me.IsAllDispatchApproved, Me.HasAsset)
            cacheItem.ConsignmentClientID = ConsignmentClientID
            cacheItem.HasMixedStatus = HasMixedStatus
            cacheItem.LocationID = LocationID
            cacheItem.ParentStockLocationStockLocationID = ParentStockLocationStockLocationID
            cacheItem.StockLocationName = StockLocationName
            cacheItem.AssetTypeID = AssetTypeID
            cacheItem.IsAllDestructionApproved = IsAllDestructionApproved
            cacheItem.IsAllDispatchApproved = IsAllDispatchApproved
            cacheItem.HasAsset = HasAsset
            cacheItem.CacheItemID = Me.CacheItemID
            cacheItem.CacheExpiryMins = Me.CacheExpiryMins
            cacheItem.ExpiryDateTime = Me.ExpiryDateTime
            cacheItem.ProcName = Me.ProcName
            cacheItem.RootName = Me.RootName
            cacheItem.RootDisplayName = Me.RootDisplayName
            cacheItem.IsMaxRows = Me.IsMaxRows
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim whereClause As IEnumerable(Of DataRow)
                Try
                    ' Each test passes outright when its criterion is empty. Example:
                    ' HasMixedStatus True with LocationID 7 keeps rows whose HASMIXEDSTATUS is
                    ' True and whose LOCATIONID is 7, ignoring other columns. For
                    ' StockLocationName, a null column is read as an empty string and compared
                    ' upper-cased: "bay a" matches "Bay A" but not "Bay A1".
                    whereClause = (From row In Me.MasterData
                                   Where If(cacheItem.ConsignmentClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = cacheItem.ConsignmentClientID) _
                                         AndAlso If(cacheItem.HasMixedStatus = True, If(cacheItem.HasMixedStatus = True AndAlso row.Field(Of Boolean)(Fields.HASMIXEDSTATUS) = True, True, False), True) _
                                         AndAlso If(cacheItem.LocationID Is Nothing, True, row.Field(Of Integer?)(Fields.LOCATIONID) = cacheItem.LocationID) _
                                         AndAlso If(cacheItem.ParentStockLocationStockLocationID Is Nothing, True, row.Field(Of Integer?)(Fields.PARENTSTOCKLOCATIONSTOCKLOCATIONID) = cacheItem.ParentStockLocationStockLocationID) _
                                         AndAlso If(cacheItem.StockLocationName IsNot Nothing, If(cacheItem.StockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "").ToUpper = cacheItem.StockLocationName.ToUpper, True, False), True) _
                                         AndAlso If(cacheItem.AssetTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = cacheItem.AssetTypeID) _
                                         AndAlso If(cacheItem.IsAllDestructionApproved = True, If(cacheItem.IsAllDestructionApproved = True AndAlso row.Field(Of Boolean)(Fields.ISALLDESTRUCTIONAPPROVED) = True, True, False), True) _
                                         AndAlso If(cacheItem.IsAllDispatchApproved = True, If(cacheItem.IsAllDispatchApproved = True AndAlso row.Field(Of Boolean)(Fields.ISALLDISPATCHAPPROVED) = True, True, False), True) _
                                         AndAlso If(cacheItem.HasAsset = True, If(cacheItem.HasAsset = True AndAlso row.Field(Of Boolean)(Fields.HASASSET) = True, True, False), True)
                                   Select row).ToList()
                Catch ex As Exception
                    ' Any failure while filtering, such as a missing column or a DBNull read
                    ' through Field(Of Boolean), surfaces with this message and the original as
                    ' its inner exception.
                    Throw New Exception("Linq filtering exception for CalcStockLocation_StockAnalysis", ex)
                End Try
                ' The query has already run inside the Try, so Count and CopyToDataTable read the list.
                If whereClause IsNot Nothing AndAlso whereClause.Count > 0 Then
                    cacheItem.MasterData = whereClause.CopyToDataTable
                Else
                    ' With no matching rows, Clone keeps the column schema with no rows, since
                    ' CopyToDataTable cannot build a table from an empty sequence.
                    cacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the caller never holds the cached table
                ' itself.
                cacheItem.MasterData = Me.MasterData.Copy
            End If
            Return cacheItem
        End Function

    End Class

End Namespace
