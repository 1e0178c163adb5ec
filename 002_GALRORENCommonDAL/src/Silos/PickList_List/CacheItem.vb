' Holds the filter values for a pick-list query together with the rows already loaded for it, and
' turns those values into stored-procedure parameters. The twelve filter properties feed
' SQLParameters when data is fetched from the database. ApplyLinq derives a new item from a loaded
' one by filtering MasterData in memory on the four location IDs, so no second database call is
' needed. The Fields module supplies the column names that filtering reads, so those names must
' match the columns that end up in MasterData. Cache bookkeeping such as CacheItemID,
' ExpiryDateTime and ProcName comes from Framework.CacheItem and is copied by hand in ApplyLinq.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.PickList_List
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' For this ID and ToLocationID, FromStockLocationID and ToStockLocationID, Nothing in the
        ''' matching ApplyLinq argument means no restriction on that column.
        ''' </summary>
        Public Property FromLocationID As System.Nullable(Of Int32)
        Public Property ToLocationID As System.Nullable(Of Int32)
        ''' <summary>
        ''' PickListRef, the dates and the name and status filters reach the database only through
        ''' SQLParameters; ApplyLinq copies them unchanged and does not filter rows by them.
        ''' </summary>
        Public Property PickListRef As String
        Public Property DateFrom As System.Nullable(Of Date)
        Public Property DateTo As System.Nullable(Of Date)
        Public Property FilterHandlingUnitStockLocationName As String
        Public Property FilterStockCageStockLocationName As String
        Public Property FromStockLocationID As System.Nullable(Of Int32)
        Public Property ToStockLocationID As System.Nullable(Of Int32)
        Public Property FilterPickListStatusID As System.Nullable(Of Int32)
        Public Property FilterDispatchPalletStockLocationName As String
        Public Property FilterDeliveryPalletStockLocationName As String

        ''' <summary>
        ''' Builds a new list of new SqlParameter objects on every read, one per filter, with
        ''' matching names. Fresh objects matter because a SqlParameter can belong to only one
        ''' command's parameter collection at a time. Adding a filter means adding a property, a
        ''' constructor argument, that argument in ApplyLinq's constructor call and a line here.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, FromLocationID),
                                                       ParameterHelper.CreateParameter("ToLocationID", SqlDbType.Int, ParameterDirection.Input, ToLocationID),
                                                       ParameterHelper.CreateParameter("PickListRef", SqlDbType.VarChar, ParameterDirection.Input, PickListRef),
                                                       ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                                                       ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                                                       ParameterHelper.CreateParameter("FilterHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, FilterHandlingUnitStockLocationName),
                                                       ParameterHelper.CreateParameter("FilterStockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, FilterStockCageStockLocationName),
                                                       ParameterHelper.CreateParameter("FromStockLocationID", SqlDbType.Int, ParameterDirection.Input, FromStockLocationID),
                                                       ParameterHelper.CreateParameter("ToStockLocationID", SqlDbType.Int, ParameterDirection.Input, ToStockLocationID),
                                                       ParameterHelper.CreateParameter("FilterPickListStatusID", SqlDbType.Int, ParameterDirection.Input, FilterPickListStatusID),
                                                       ParameterHelper.CreateParameter("FilterDispatchPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, FilterDispatchPalletStockLocationName),
                                                       ParameterHelper.CreateParameter("FilterDeliveryPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, FilterDeliveryPalletStockLocationName)
                                                      }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the parameter objects SQLParameters has just created;
        ''' ApplyLinq uses its count to choose between filtering MasterData and copying it whole.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim lst As New List(Of SqlParameter)
                lst.AddRange(SQLParameters)

                Return lst

            End Get
        End Property

        Public Sub New()
            Call MyBase.New()

        End Sub

        ''' <summary>
        ''' Arguments are positional, in the same order as SQLParameters; ApplyLinq calls this
        ''' constructor in that order, so reordering or inserting an argument must be mirrored
        ''' there.
        ''' </summary>
        Public Sub New(ByVal FromLocationID As System.Nullable(Of Int32), ByVal ToLocationID As System.Nullable(Of Int32), ByVal PickListRef As String, ByVal DateFrom As System.Nullable(Of Date), ByVal DateTo As System.Nullable(Of Date), ByVal FilterHandlingUnitStockLocationName As String, ByVal FilterStockCageStockLocationName As String, ByVal FromStockLocationID As System.Nullable(Of Int32), ByVal ToStockLocationID As System.Nullable(Of Int32), ByVal FilterPickListStatusID As System.Nullable(Of Int32), ByVal FilterDispatchPalletStockLocationName As String, ByVal FilterDeliveryPalletStockLocationName As String)
            Call MyBase.New()

            Me.FromLocationID = FromLocationID
            Me.ToLocationID = ToLocationID
            Me.PickListRef = PickListRef
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.FilterHandlingUnitStockLocationName = FilterHandlingUnitStockLocationName
            Me.FilterStockCageStockLocationName = FilterStockCageStockLocationName
            Me.FromStockLocationID = FromStockLocationID
            Me.ToStockLocationID = ToStockLocationID
            Me.FilterPickListStatusID = FilterPickListStatusID
            Me.FilterDispatchPalletStockLocationName = FilterDispatchPalletStockLocationName
            Me.FilterDeliveryPalletStockLocationName = FilterDeliveryPalletStockLocationName
        End Sub

        ''' <summary>
        ''' Returns a new item whose rows are this item's MasterData narrowed to the four given
        ''' location IDs; the item it is called on is only read, never changed. The arguments shadow
        ''' the same-named properties: Me. reads the current values, while the unqualified names in
        ''' the query below are the arguments.
        ''' </summary>
        Public Function ApplyLinq(ByVal FromLocationID As System.Nullable(Of Int32), ByVal ToLocationID As System.Nullable(Of Int32), ByVal FromStockLocationID As System.Nullable(Of Int32), ByVal ToStockLocationID As System.Nullable(Of Int32)) As CacheItem
            ' Starts from this item's filters; the four IDs are then replaced by the arguments, so
            ' the new item's properties describe the rows it holds.
            Dim newCacheItem As New CacheItem(Me.FromLocationID, Me.ToLocationID, PickListRef, DateFrom, DateTo, FilterHandlingUnitStockLocationName, FilterStockCageStockLocationName, Me.FromStockLocationID, Me.ToStockLocationID, FilterPickListStatusID, FilterDispatchPalletStockLocationName, FilterDeliveryPalletStockLocationName)

            newCacheItem.FromLocationID = FromLocationID
            newCacheItem.ToLocationID = ToLocationID
            newCacheItem.FromStockLocationID = FromStockLocationID
            newCacheItem.ToStockLocationID = ToStockLocationID
            ' Base-class values are copied one by one; a base property not listed here is not
            ' carried over to the new item.
            newCacheItem.CacheItemID = CacheItemID
            newCacheItem.CacheExpiryMins = CacheExpiryMins
            newCacheItem.ExpiryDateTime = ExpiryDateTime
            newCacheItem.ProcName = ProcName
            newCacheItem.RootName = RootName
            newCacheItem.RootDisplayName = RootDisplayName
            newCacheItem.IsMaxRows = IsMaxRows

            ' Example: FromLocationID = 5 with the other three Nothing keeps rows whose
            ' FROMLOCATIONID is 5, whatever their other IDs; with all four Nothing every row
            ' passes the Where.
            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
                Dim dr As IEnumerable(Of DataRow)

                Try
                    ' A DBNull column gives Nothing, and Nothing = 5 yields Nothing, which Where
                    ' treats as False. Such rows therefore drop out whenever that filter is set.
                    ' ToList reads the rows here, inside the Try, before dr.Count and
                    ' CopyToDataTable below.
                    dr = (From row In MasterData.AsEnumerable Where _
                                                            (FromLocationID Is Nothing OrElse row.Field(Of System.Nullable(Of Int32))(Fields.FROMLOCATIONID) = FromLocationID) _
                                                            AndAlso (ToLocationID Is Nothing OrElse row.Field(Of System.Nullable(Of Int32))(Fields.TOLOCATIONID) = ToLocationID) _
                                                            AndAlso (FromStockLocationID Is Nothing OrElse row.Field(Of System.Nullable(Of Int32))(Fields.FROMSTOCKLOCATIONID) = FromStockLocationID) _
                                                            AndAlso (ToStockLocationID Is Nothing OrElse row.Field(Of System.Nullable(Of Int32))(Fields.TOSTOCKLOCATIONID) = ToStockLocationID)
                                                Select row).ToList()

                Catch ex As Exception
                    ' A failure while reading rows, such as a missing column or a column that is
                    ' not Int32, is rethrown with the silo name and the original exception as
                    ' InnerException.
                    Throw New Exception("Linq filtering exception for PickList_List", ex)

                End Try

                ' CopyToDataTable throws on an empty sequence, hence the count check; it builds a
                ' table with MasterData's columns from the matching rows.
                If Not dr Is Nothing AndAlso dr.Count > 0 Then
                    newCacheItem.MasterData = dr.CopyToDataTable
                Else
                    ' Clone gives the same columns with no rows, so a filter that matches nothing
                    ' yields an empty table rather than Nothing.
                    newCacheItem.MasterData = MasterData.Clone()
                End If
            Else
                ' Copy duplicates columns and rows, so later edits to either table leave the other
                ' untouched.
                newCacheItem.MasterData = MasterData.Copy()
            End If

            Return newCacheItem
        End Function

    End Class

    ''' <summary>
    ''' Column names by which MasterData rows are read; ApplyLinq uses the four ID entries, so each
    ''' string must equal the column name the procedure returns.
    ''' </summary>
    Public Module Fields
        Public PICKLISTID As String = "PICKLISTID"
        Public FROMLOCATIONID As String = "FROMLOCATIONID"
        Public FROMLOCATIONNAME As String = "FROMLOCATIONNAME"
        Public TOLOCATIONID As String = "TOLOCATIONID"
        Public TOLOCATIONNAME As String = "TOLOCATIONNAME"
        Public PICKDATE As String = "PICKDATE"
        Public PICKLISTREF As String = "PICKLISTREF"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public PICKLISTSTATUSNAME As String = "PICKLISTSTATUSNAME"
        Public PICKLISTITEM_HANDLINGUNITCOUNT As String = "PICKLISTITEM_HANDLINGUNITCOUNT"
        Public PICKLISTITEM_STOCKCAGECOUNT As String = "PICKLISTITEM_STOCKCAGECOUNT"
        Public FILTERHANDLINGUNITSTOCKLOCATIONNAME As String = "FILTERHANDLINGUNITSTOCKLOCATIONNAME"
        Public FILTERSTOCKCAGESTOCKLOCATIONNAME As String = "FILTERSTOCKCAGESTOCKLOCATIONNAME"
        Public FROMSTOCKLOCATIONID As String = "FROMSTOCKLOCATIONID"
        Public FROMSTOCKLOCATIONNAME As String = "FROMSTOCKLOCATIONNAME"
        Public TOSTOCKLOCATIONID As String = "TOSTOCKLOCATIONID"
        Public TOSTOCKLOCATIONNAME As String = "TOSTOCKLOCATIONNAME"
        Public VEHICLEREG As String = "VEHICLEREG"
        Public FILTERPICKLISTSTATUSID As String = "FILTERPICKLISTSTATUSID"
        Public FILTERDISPATCHPALLETSTOCKLOCATIONNAME As String = "FILTERDISPATCHPALLETSTOCKLOCATIONNAME"
        Public PICKLISTITEM_DISPATCHPALLETCOUNT As String = "PICKLISTITEM_DISPATCHPALLETCOUNT"
        Public FILTERDELIVERYPALLETSTOCKLOCATIONNAME As String = "FILTERDELIVERYPALLETSTOCKLOCATIONNAME"
        Public PICKLISTITEM_DELIVERYPALLETCOUNT As String = "PICKLISTITEM_DELIVERYPALLETCOUNT"
    End Module

End Namespace
