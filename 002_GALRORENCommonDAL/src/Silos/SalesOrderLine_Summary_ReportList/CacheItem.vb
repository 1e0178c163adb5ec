' Holds the ten nullable filter values for the sales-order-line summary report and turns them into
' input parameters for a stored procedure call. ApplyLinq derives a narrower item from one whose
' MasterData is already loaded. It copies every filter and the cache bookkeeping fields into a new
' CacheItem, replaces the two asset filters, and filters the loaded rows in memory on those two
' columns instead of querying again. The source item is never changed, and MasterData must be set
' before ApplyLinq is called.
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_Summary_ReportList

	Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties (SQL Params)"
        Public Property AssetModelID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ActualDeliveryDateFrom As Date?
        Public Property ActualDeliveryDateTo As Date?
        Public Property CheckedInDateFrom As Date?
        Public Property CheckedInDateTo As Date?
        Public Property FilterSalesOrderID As Integer?
        Public Property FilterServiceContractID As Integer?
        Public Property FilterServiceTypeID As Integer?
        ''' <summary>
        ''' Builds a new list on every read, with the ten input parameters in a fixed order. Each
        ''' parameter name matches its property name.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ActualDeliveryDateFrom", SqlDbType.Date, ParameterDirection.Input, Me.ActualDeliveryDateFrom),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ActualDeliveryDateTo", SqlDbType.Date, ParameterDirection.Input, Me.ActualDeliveryDateTo),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CheckedInDateFrom", SqlDbType.Date, ParameterDirection.Input, Me.CheckedInDateFrom),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CheckedInDateTo", SqlDbType.Date, ParameterDirection.Input, Me.CheckedInDateTo),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterSalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.FilterSalesOrderID),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.FilterServiceContractID),
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterServiceTypeID", SqlDbType.Int, ParameterDirection.Input, Me.FilterServiceTypeID)
                }
            End Get
        End Property
        ''' <summary>
        ''' Holds the ten SQL parameters, so ApplyLinq's non-empty check passes as long as this list
        ''' is unchanged. Parameters added here affect only that check and not the database call.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim Result As New List(Of SqlClient.SqlParameter)
                Result.AddRange(Me.SQLParameters)
                Return Result
                'Here you can add any parameters NOT required for the SQL call (to speed up performance) but ARE required for the Linq filtering.
            End Get
        End Property

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Leaves every filter as Nothing.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sets all ten filters in the order they are declared. ApplyLinq uses this constructor to
        ''' clone the source item's filters.
        ''' </summary>
        Public Sub New( _
                ByVal AssetModelID As Integer?, _
                ByVal AssetTypeID As Integer?, _
                ByVal ConsignmentClientID As Integer?, _
                ByVal ActualDeliveryDateFrom As Date?, _
                ByVal ActualDeliveryDateTo As Date?, _
                ByVal CheckedInDateFrom As Date?, _
                ByVal CheckedInDateTo As Date?, _
                ByVal FilterSalesOrderID As Integer?, _
                ByVal FilterServiceContractID As Integer?, _
                ByVal FilterServiceTypeID As Integer?)

            Me.AssetModelID = AssetModelID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ActualDeliveryDateFrom = ActualDeliveryDateFrom
            Me.ActualDeliveryDateTo = ActualDeliveryDateTo
            Me.CheckedInDateFrom = CheckedInDateFrom
            Me.CheckedInDateTo = CheckedInDateTo
            Me.FilterSalesOrderID = FilterSalesOrderID
            Me.FilterServiceContractID = FilterServiceContractID
            Me.FilterServiceTypeID = FilterServiceTypeID
        End Sub
#End Region

#Region " Apply Filter "
        ''' <summary>
        ''' Returns a new item whose rows are the subset of Me.MasterData matching the given asset
        ''' filters. Because the source rows were loaded with the source's own filters, this can
        ''' only narrow that set. For example, ApplyLinq(7, Nothing) keeps rows whose ASSETMODELID
        ''' is 7, of any asset type.
        ''' </summary>
        Public Function ApplyLinq(
                ByVal AssetModelID As Integer?,
                ByVal AssetTypeID As Integer?) _
                As CacheItem

            ' All filters are copied first, then the two asset filters are overwritten, so the
            ' other eight still describe how the rows were loaded.
            Dim Result As New CacheItem(Me.AssetModelID, Me.AssetTypeID, Me.ConsignmentClientID, Me.ActualDeliveryDateFrom, Me.ActualDeliveryDateTo, Me.CheckedInDateFrom, Me.CheckedInDateTo, Me.FilterSalesOrderID, Me.FilterServiceContractID, Me.FilterServiceTypeID)
            With Result
                .AssetModelID = AssetModelID
                .AssetTypeID = AssetTypeID
                ' Carries over the identity, expiry, procedure and max-rows state, so the derived
                ' item reports the same cache entry as its source.
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows

                If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                    Dim FilteredView As IEnumerable(Of DataRow)
                    Try
                        ' A Nothing filter matches every row. With a filter set, a row whose
                        ' column is null compares as Nothing, which Where treats as false, so that
                        ' row is dropped.
                        FilteredView = (From row In Me.MasterData
                         Where (.AssetModelID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETMODELID) = .AssetModelID) _
                         AndAlso (.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = .AssetTypeID)
                              Select row).ToList()
                    Catch ex As Exception
                        ' Wraps any failure with the report name and keeps the original as the
                        ' inner exception.
                        Throw New Exception("Linq filtering exception for SalesOrderLine_Summary_ReportList", ex)
                    End Try
                    ' CopyToDataTable throws on an empty sequence, so no matches takes the Clone
                    ' path instead. Count and CopyToDataTable read the list built inside the Try.
                    If FilteredView IsNot Nothing AndAlso FilteredView.Count > 0 Then
                        .MasterData = FilteredView.CopyToDataTable()
                    Else
                        ' Clone copies the columns but no rows, so callers still get the full
                        ' schema.
                        .MasterData = Me.MasterData.Clone
                    End If
                Else
                    ' Copy duplicates schema and rows, so the new item does not share its table
                    ' with the source.
                    .MasterData = Me.MasterData.Copy
                End If
            End With
            Return Result
        End Function
#End Region

    End Class

End Namespace
