' Holds one cached result set of the procedure together with the five filter values that produced
' it. MasterData, expiry, IDs and Finalise come from the framework base class. SQLParameters turns
' the filter values into input parameters for the load. ApplyLinq builds a per-request copy whose
' MasterData is narrowed by the caller's filters, so the cached instance's rows and filters are
' not modified. The API treats a filter left as Nothing as a wildcard when deciding whether this
' item can serve a later request.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetDecisionInProgressList

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem


#Region "Properties"

        ''' <summary>
        ''' Backing fields for the filters. Nothing means the load was not restricted on that
        ''' column.
        ''' </summary>
        Private _AssetModelID As Integer?
        Private _AssetTypeID As Integer?
        Private _ConsignmentClientID As Integer?
        Private _ForeignAssetActionTextID As Integer?
        Private _CompositeBadgeLabelClientID As Integer?

        'Common & linq data filters for foreign asset decision pages.
        Public Property AssetModelID As Integer?
            Get
                Return _AssetModelID
            End Get
            Set(value As Integer?)
                _AssetModelID = value
            End Set
        End Property

        Public Property AssetTypeID As Integer?
            Get
                Return _AssetTypeID
            End Get
            Set(value As Integer?)
                _AssetTypeID = value
            End Set
        End Property

        Public Property ConsignmentClientID As Integer?
            Get
                Return _ConsignmentClientID
            End Get
            Set(value As Integer?)
                _ConsignmentClientID = value
            End Set
        End Property
        Public Property ForeignAssetActionTextID As Integer?
            Get
                Return _ForeignAssetActionTextID
            End Get
            Set(value As Integer?)
                _ForeignAssetActionTextID = value
            End Set
        End Property
        Public Property CompositeBadgeLabelClientID As Integer?
            Get
                Return _CompositeBadgeLabelClientID
            End Get
            Set(value As Integer?)
                _CompositeBadgeLabelClientID = value
            End Set
        End Property

#End Region

#Region "Framework"

        ''' <summary>
        ''' Builds a new list of five Int input parameters on every read, each named after its
        ''' filter property.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim MySQLParameters As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("ForeignAssetActionTextID", SqlDbType.Int, ParameterDirection.Input, ForeignAssetActionTextID),
                    ParameterHelper.CreateParameter("CompositeBadgeLabelClientID", SqlDbType.Int, ParameterDirection.Input, CompositeBadgeLabelClientID)
                }

                Return MySQLParameters

            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters, so the list always holds the same five entries.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get

                Dim MyLinqParameters As New List(Of SqlParameter)
                MyLinqParameters.AddRange(SQLParameters)

                Return MyLinqParameters

            End Get
        End Property

        ''' <summary>
        ''' Leaves every filter as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(
                    AssetModelID As Integer?,
                    AssetTypeID As Integer?,
                    ConsignmentClientID As Integer?,
                    ForeignAssetActionTextID As Integer?,
                    CompositeBadgeLabelClientID As Integer?
        )

            Me.AssetModelID = AssetModelID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ForeignAssetActionTextID = ForeignAssetActionTextID
            Me.CompositeBadgeLabelClientID = CompositeBadgeLabelClientID

        End Sub

        ''' <summary>
        ''' The initializer first takes this item's filters, then overwrites four of them with the
        ''' request's values. ConsignmentClientID stays the cached one. ID, expiry, names and
        ''' IsMaxRows are copied so the result reports the same cache entry.
        ''' </summary>
        Public Function ApplyLinq(
                    AssetModelID As Integer?,
                    AssetTypeID As Integer?,
                    ForeignAssetActionTextID As Integer?,
                    CompositeBadgeLabelClientID As Integer?
        ) As CacheItem

            Dim NewCacheItem As New CacheItem(Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID, Me.ForeignAssetActionTextID, Me.CompositeBadgeLabelClientID) With {
                .AssetModelID = AssetModelID,
                .AssetTypeID = AssetTypeID,
                .ForeignAssetActionTextID = ForeignAssetActionTextID,
                .CompositeBadgeLabelClientID = CompositeBadgeLabelClientID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A null request filter lets every row through; otherwise the column value
                    ' must equal it. For example, cached rows for all models with a request of
                    ' AssetModelID 12 keep only rows whose ASSETMODELID is 12.
                    rows = (From row In MasterData
                           Where (If(NewCacheItem.AssetModelID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETMODELID) = NewCacheItem.AssetModelID)) _
                 AndAlso (If(NewCacheItem.AssetTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = NewCacheItem.AssetTypeID)) _
                 AndAlso (If(NewCacheItem.ForeignAssetActionTextID Is Nothing, True, row.Field(Of Integer?)(Fields.FOREIGNASSETACTIONTEXTID) = NewCacheItem.ForeignAssetActionTextID)) _
                 AndAlso (If(NewCacheItem.CompositeBadgeLabelClientID Is Nothing, True, row.Field(Of Integer?)(Fields.COMPOSITEBADGELABELCLIENTID) = NewCacheItem.CompositeBadgeLabelClientID))
                           Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure, such as a missing column or an unexpected column type,
                    ' keeping the original as the inner exception.
                    Throw (New Exception("Linq filtering exception for SalesOrderLine_ForeignAssetDecisionInProgressList", ex))
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone
                ' instead. Clone copies the schema only, giving a zero-row table with the same
                ' columns.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    NewCacheItem.MasterData = rows.CopyToDataTable
                Else
                    NewCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so callers never share the cached table.
                NewCacheItem.MasterData = MasterData.Copy
            End If

            Return NewCacheItem

        End Function

#End Region


    End Class

End Namespace
