Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetStatus_CurrentList

    ''' <summary>
    ''' Cache entry for one filter set of the current asset status list. AssetStatusID, AssetTypeID and IsNotPendingDelivery are also narrowed in memory by ApplyLinq.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' Filter values. ApplyLinq can replace only AssetStatusID, AssetTypeID and
        ''' IsNotPendingDelivery; the rest keep the values the item was loaded with.
        ''' </summary>
        Public Property AssetStatusID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property OwnerClientID As Integer?
        ''' <summary>
        ''' Not nullable: False applies no delivery filter, and True keeps only rows whose
        ''' ISNOTPENDINGDELIVERY is true.
        ''' </summary>
        Public Property IsNotPendingDelivery As Boolean
        Public Property ServiceTypeID As Integer?
        Public Property ConsignmentArrivalFromDate As Date?
        Public Property ConsignmentArrivalToDate As Date?
        Public Property ProcessingCompleteFromDate As Date?
        Public Property ProcessingCompleteToDate As Date?
        Public Property AssetModelID As Integer?
        Public Property ManufacturerID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds a new list of new SqlParameter objects on each read, in constructor order; a
        ''' Nothing filter value is handed to CreateParameter as it stands.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, Me.AssetStatusID),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                    ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, Me.OwnerClientID),
                    ParameterHelper.CreateParameter("IsNotPendingDelivery", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotPendingDelivery),
                    ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceTypeID),
                    ParameterHelper.CreateParameter("ConsignmentArrivalFromDate", SqlDbType.Date, ParameterDirection.Input, Me.ConsignmentArrivalFromDate),
                    ParameterHelper.CreateParameter("ConsignmentArrivalToDate", SqlDbType.Date, ParameterDirection.Input, Me.ConsignmentArrivalToDate),
                    ParameterHelper.CreateParameter("ProcessingCompleteFromDate", SqlDbType.Date, ParameterDirection.Input, Me.ProcessingCompleteFromDate),
                    ParameterHelper.CreateParameter("ProcessingCompleteToDate", SqlDbType.Date, ParameterDirection.Input, Me.ProcessingCompleteToDate),
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, Me.ManufacturerID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A fresh copy of SQLParameters; ApplyLinq filters in memory only when this list is not
        ''' empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Takes every filter in the order SQLParameters lists them; ApplyLinq clones an item
        ''' through this constructor.
        ''' </summary>
        Public Sub New(AssetStatusID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, OwnerClientID As Integer?, IsNotPendingDelivery As Boolean, ServiceTypeID As Integer?, ConsignmentArrivalFromDate As Date?, ConsignmentArrivalToDate As Date?, ProcessingCompleteFromDate As Date?, ProcessingCompleteToDate As Date?, AssetModelID As Integer?, ManufacturerID As Integer?)
            Me.AssetStatusID = AssetStatusID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.OwnerClientID = OwnerClientID
            Me.IsNotPendingDelivery = IsNotPendingDelivery
            Me.ServiceTypeID = ServiceTypeID
            Me.ConsignmentArrivalFromDate = ConsignmentArrivalFromDate
            Me.ConsignmentArrivalToDate = ConsignmentArrivalToDate
            Me.ProcessingCompleteFromDate = ProcessingCompleteFromDate
            Me.ProcessingCompleteToDate = ProcessingCompleteToDate
            Me.AssetModelID = AssetModelID
            Me.ManufacturerID = ManufacturerID
        End Sub

        ''' <summary>
        ''' Derives a narrowed item from this one without changing this item's MasterData. The
        ''' server-side filters and cache metadata are copied, the three in-memory filters are
        ''' replaced by the arguments, and the rows are filtered from this item's table. Example:
        ''' with AssetStatusID 3, AssetTypeID Nothing and IsNotPendingDelivery False, every row
        ''' whose ASSETSTATUSID is 3 is kept, whatever its type.
        ''' </summary>
        Public Function ApplyLinq(AssetStatusID As Integer?, AssetTypeID As Integer?, IsNotPendingDelivery As Boolean) As CacheItem
            Dim CacheItemInstance As New CacheItem(Me.AssetStatusID, Me.AssetTypeID, Me.ConsignmentClientID, Me.OwnerClientID, Me.IsNotPendingDelivery, Me.ServiceTypeID, Me.ConsignmentArrivalFromDate, Me.ConsignmentArrivalToDate, Me.ProcessingCompleteFromDate, Me.ProcessingCompleteToDate, Me.AssetModelID, Me.ManufacturerID)

            ' The new values replace the loaded ones, so the derived item describes the narrowed
            ' set rather than the set it came from.
            CacheItemInstance.AssetStatusID = AssetStatusID
            CacheItemInstance.AssetTypeID = AssetTypeID
            CacheItemInstance.IsNotPendingDelivery = IsNotPendingDelivery

            ' The derived item carries the same ID, expiry, procedure and max-rows flag as its
            ' source.
            CacheItemInstance.CacheItemID = Me.CacheItemID
            CacheItemInstance.CacheExpiryMins = Me.CacheExpiryMins
            CacheItemInstance.ExpiryDateTime = Me.ExpiryDateTime
            CacheItemInstance.ProcName = Me.ProcName
            CacheItemInstance.RootName = Me.RootName
            CacheItemInstance.RootDisplayName = Me.RootDisplayName
            CacheItemInstance.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' A Nothing filter lets every row through. A set filter keeps only rows whose
                    ' column equals it; a DBNull column compares as Nothing, which Where treats as
                    ' no match. Field(Of Boolean) is evaluated only when IsNotPendingDelivery is
                    ' True, and it throws on a DBNull column.
                    filteredRows = (From row In Me.MasterData
                                   Where (If(CacheItemInstance.AssetStatusID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETSTATUSID) = CacheItemInstance.AssetStatusID)) _
                                   AndAlso (If(CacheItemInstance.AssetTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = CacheItemInstance.AssetTypeID)) _
                                   AndAlso (Not CacheItemInstance.IsNotPendingDelivery OrElse row.Field(Of Boolean)(Fields.ISNOTPENDINGDELIVERY))
                                   Select row).ToList()
                Catch Ex As Exception
                    ' Any failure in the query, such as a missing column or a DBNull Boolean, is
                    ' rethrown with the silo named and the original kept as the inner exception.
                    Throw New Exception("Linq filtering exception for AssetStatus_CurrentList", Ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so a result with no matches falls
                ' back to Clone, which has the same columns and no rows.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    CacheItemInstance.MasterData = filteredRows.CopyToDataTable
                Else
                    CacheItemInstance.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy keeps both the schema and the rows, so the derived item gets its own table.
                CacheItemInstance.MasterData = Me.MasterData.Copy
            End If

            Return CacheItemInstance

        End Function

#End Region

    End Class

End Namespace
