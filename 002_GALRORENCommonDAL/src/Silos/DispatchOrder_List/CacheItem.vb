' Holds the filter criteria for a cached dispatch order list, turns them into stored procedure
' parameters, or applies them in memory to rows already cached. The properties feed SQLParameters,
' which builds one input parameter per criterion. ApplyLinq builds a new item seeded from this one
' and replaces most criteria with its arguments. It then copies the shared cache settings and
' filters the inherited MasterData table into the new item. This item's MasterData is only read,
' so the same loaded item can be filtered again with other arguments.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers


Namespace Silos.DispatchOrder_List

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region "Properties"

    Public Property ClientPORef As String
    Public Property DispatchOrderNo As Integer?
    Public Property DispatchToClientID As Integer?
    Public Property DispatchOrderTypeID As Integer?
    ''' <summary>
    ''' OrderDateFrom, OrderDateTo and FilterDispatchOrderStatusID are sent as SQL parameters, but
    ''' ApplyLinq takes no arguments for them. It carries them over from this item unchanged and
    ''' never filters rows on them.
    ''' </summary>
    Public Property OrderDateFrom As Date?
    Public Property OrderDateTo As Date?
    Public Property ConsignmentClientID As Integer?
    Public Property FilterDispatchOrderStatusID As Integer?
    ''' <summary>
    ''' These two flags are independent. In ApplyLinq each True flag requires its own column to be
    ''' true, so setting both keeps only rows where both columns are true.
    ''' </summary>
    Public Property IsSpecifiedSerialNo As Boolean
    Public Property IsNotSpecifiedSerialNo As Boolean
    Public Property DispatchOrderPriorityID As Integer?
    Public Property IsRepatriation As Boolean
    Public Property OwnerClientID As Integer?
    Public Property HasNonZeroTransportCostDispatchLoadOrder As Boolean

    ''' <summary>
    ''' Builds a new list on every read, with one input parameter per criterion in a fixed order,
    ''' named as the properties are. Nullable values are handed to CreateParameter as they stand.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
                CreateParameter("ClientPORef", SqlDbType.VarChar, ParameterDirection.Input, ClientPORef),
                CreateParameter("DispatchOrderNo", SqlDbType.Int, ParameterDirection.Input, DispatchOrderNo),
                CreateParameter("DispatchToClientID", SqlDbType.Int, ParameterDirection.Input, DispatchToClientID),
                CreateParameter("DispatchOrderTypeID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderTypeID),
                CreateParameter("OrderDateFrom", SqlDbType.Date, ParameterDirection.Input, OrderDateFrom),
                CreateParameter("OrderDateTo", SqlDbType.Date, ParameterDirection.Input, OrderDateTo),
                CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                CreateParameter("FilterDispatchOrderStatusID", SqlDbType.Int, ParameterDirection.Input, FilterDispatchOrderStatusID),
                CreateParameter("IsSpecifiedSerialNo", SqlDbType.Bit, ParameterDirection.Input, IsSpecifiedSerialNo),
                CreateParameter("IsNotSpecifiedSerialNo", SqlDbType.Bit, ParameterDirection.Input, IsNotSpecifiedSerialNo),
                CreateParameter("DispatchOrderPriorityID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderPriorityID),
                CreateParameter("IsRepatriation", SqlDbType.Bit, ParameterDirection.Input, IsRepatriation),
                CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID),
                CreateParameter("HasNonZeroTransportCostDispatchLoadOrder", SqlDbType.Bit, ParameterDirection.Input, HasNonZeroTransportCostDispatchLoadOrder)
                }
      End Get
    End Property

    ''' <summary>
    ''' Returns a fresh list holding the same parameters as SQLParameters, so changing it leaves
    ''' SQLParameters untouched. ApplyLinq uses its count to decide whether to filter at all.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim _linqParams As New List(Of SqlParameter)
        _linqParams.AddRange(SQLParameters)
        Return _linqParams
      End Get
    End Property
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves every nullable criterion as Nothing and every flag False, and ApplyLinq treats those
    ''' values as no restriction.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal ClientPORef As String,
                   ByVal DispatchOrderNo As Integer?,
                   ByVal DispatchToClientID As Integer?,
                   ByVal DispatchOrderTypeID As Integer?,
                   ByVal OrderDateFrom As Date?,
                   ByVal OrderDateTo As Date?,
                   ByVal ConsignmentClientID As Integer?,
                   ByVal FilterDispatchOrderStatusID As Integer?,
                   ByVal IsSpecifiedSerialNo As Boolean,
                   ByVal IsNotSpecifiedSerialNo As Boolean,
                   ByVal DispatchOrderPriorityID As Integer?,
                   ByVal IsRepatriation As Boolean,
                   ByVal OwnerClientID As Integer?,
                   ByVal HasNonZeroTransportCostDispatchLoadOrder As Boolean)

      Me.ClientPORef = ClientPORef
      Me.DispatchOrderNo = DispatchOrderNo
      Me.DispatchToClientID = DispatchToClientID
      Me.DispatchOrderTypeID = DispatchOrderTypeID
      Me.OrderDateFrom = OrderDateFrom
      Me.OrderDateTo = OrderDateTo
      Me.ConsignmentClientID = ConsignmentClientID
      Me.FilterDispatchOrderStatusID = FilterDispatchOrderStatusID
      Me.IsSpecifiedSerialNo = IsSpecifiedSerialNo
      Me.IsNotSpecifiedSerialNo = IsNotSpecifiedSerialNo
      Me.DispatchOrderPriorityID = DispatchOrderPriorityID
      Me.IsRepatriation = IsRepatriation
      Me.OwnerClientID = OwnerClientID
      Me.HasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder


    End Sub

#End Region

    ''' <summary>
    ''' Returns a new item narrowed by the arguments and leaves this item and its MasterData
    ''' unchanged. Callers must pass the full set of eleven criteria, because each argument
    ''' replaces, rather than merges with, the matching value.
    ''' </summary>
    Public Overloads Function ApplyLinq(ClientPORef As String,
                                        DispatchOrderNo As Integer?,
                                        DispatchToClientID As Integer?,
                                        DispatchOrderTypeID As Integer?,
                                        ConsignmentClientID As Integer?,
                                        IsSpecifiedSerialNo As Boolean,
                                        IsNotSpecifiedSerialNo As Boolean,
                                        DispatchOrderPriorityID As Integer?,
                                        IsRepatriation As Boolean,
                                        OwnerClientID As Integer?,
                                        HasNonZeroTransportCostDispatchLoadOrder As Boolean) As CacheItem

      ' Seeding from this item first lets the three criteria that have no arguments reach the
      ' copy. The eleven assignments below then overwrite everything else.
      Dim c As New CacheItem(Me.ClientPORef, Me.DispatchOrderNo, Me.DispatchToClientID, Me.DispatchOrderTypeID, OrderDateFrom, OrderDateTo, Me.ConsignmentClientID, FilterDispatchOrderStatusID, Me.IsSpecifiedSerialNo, Me.IsNotSpecifiedSerialNo, Me.DispatchOrderPriorityID, Me.IsRepatriation, Me.OwnerClientID, Me.HasNonZeroTransportCostDispatchLoadOrder)

      c.ClientPORef = ClientPORef
      c.DispatchOrderNo = DispatchOrderNo
      c.DispatchToClientID = DispatchToClientID
      c.DispatchOrderTypeID = DispatchOrderTypeID
      c.ConsignmentClientID = ConsignmentClientID
      c.IsSpecifiedSerialNo = IsSpecifiedSerialNo
      c.IsNotSpecifiedSerialNo = IsNotSpecifiedSerialNo
      c.DispatchOrderPriorityID = DispatchOrderPriorityID
      c.IsRepatriation = IsRepatriation
      c.OwnerClientID = OwnerClientID
      c.HasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder

      'Common Fields
      c.CacheItemID = CacheItemID
      ' The cache identity, expiry, procedure and root names, and the row-limit flag are copied so
      ' the filtered item describes the same cached source as this one.
      c.CacheExpiryMins = CacheExpiryMins
      c.ExpiryDateTime = ExpiryDateTime
      c.ProcName = ProcName
      c.RootName = RootName
      c.RootDisplayName = RootDisplayName
      c.IsMaxRows = IsMaxRows

      ' Should we perform filtering with Linq or just return the Masterdata?
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then ' Yes, we should, there are fields to check against so lets get on with it

        Dim results As IEnumerable(Of DataRow)
        Try

          ' Each clause passes when its criterion is unset: Nothing for the nullable values, False
          ' for the flags. A True flag requires the column to be True, and a False flag keeps rows
          ' of either value. For example, IsRepatriation False with OwnerClientID 7 keeps every
          ' row whose owner column is 7, repatriation or not. ClientPORef is compared after
          ' ToUpper on both sides, and a null column counts as empty text, so "abc" matches "ABC".
          ' A null integer column makes that comparison Nothing rather than True, so the row is
          ' dropped whenever that criterion is set. ToList runs the query here, inside the Try.
          results = (From row In MasterData.AsEnumerable
                          Where (c.ClientPORef Is Nothing OrElse (c.ClientPORef IsNot Nothing AndAlso If(row.Field(Of String)(DAL.Silos.DispatchOrder_List.Fields.CLIENTPOREF), "").ToUpper = c.ClientPORef.ToUpper)) _
                      AndAlso (Not c.DispatchOrderNo.HasValue OrElse (c.DispatchOrderNo.HasValue AndAlso row.Field(Of Integer?)(DAL.Silos.DispatchOrder_List.Fields.DISPATCHORDERNO) = c.DispatchOrderNo)) _
                      AndAlso (Not c.DispatchToClientID.HasValue OrElse (c.DispatchToClientID.HasValue AndAlso row.Field(Of Integer?)(DAL.Silos.DispatchOrder_List.Fields.DISPATCHTOCLIENTID) = c.DispatchToClientID)) _
                      AndAlso (Not c.DispatchOrderTypeID.HasValue OrElse (c.DispatchOrderTypeID.HasValue AndAlso row.Field(Of Integer?)(DAL.Silos.DispatchOrder_List.Fields.DISPATCHORDERTYPEID) = c.DispatchOrderTypeID)) _
                      AndAlso (Not c.ConsignmentClientID.HasValue OrElse (c.ConsignmentClientID.HasValue AndAlso row.Field(Of Integer?)(DAL.Silos.DispatchOrder_List.Fields.CONSIGNMENTCLIENTID) = c.ConsignmentClientID)) _
                      AndAlso (Not c.IsSpecifiedSerialNo OrElse (c.IsSpecifiedSerialNo AndAlso row.Field(Of Boolean)(DAL.Silos.DispatchOrder_List.Fields.ISSPECIFIEDSERIALNO) = True)) _
                      AndAlso (Not c.IsNotSpecifiedSerialNo OrElse (c.IsNotSpecifiedSerialNo AndAlso row.Field(Of Boolean)(DAL.Silos.DispatchOrder_List.Fields.ISNOTSPECIFIEDSERIALNO) = True)) _
                      AndAlso (Not c.DispatchOrderPriorityID.HasValue OrElse (c.DispatchOrderPriorityID.HasValue AndAlso row.Field(Of Integer?)(DAL.Silos.DispatchOrder_List.Fields.DISPATCHORDERPRIORITYID) = c.DispatchOrderPriorityID)) _
                      AndAlso (Not c.IsRepatriation OrElse (c.IsRepatriation AndAlso row.Field(Of Boolean)(DAL.Silos.DispatchOrder_List.Fields.ISREPATRIATION) = True)) _
                      AndAlso (Not c.OwnerClientID.HasValue OrElse (c.OwnerClientID.HasValue AndAlso row.Field(Of Integer?)(DAL.Silos.DispatchOrder_List.Fields.OWNERCLIENTID) = c.OwnerClientID)) _
                      AndAlso (Not c.HasNonZeroTransportCostDispatchLoadOrder OrElse (c.HasNonZeroTransportCostDispatchLoadOrder AndAlso row.Field(Of Boolean)(DAL.Silos.DispatchOrder_List.Fields.HASNONZEROTRANSPORTCOSTDISPATCHLOADORDER) = True))
                          Select row).ToList()

        Catch ex As Exception
          ' Any error raised while the rows are evaluated is rethrown with the original kept as
          ' the inner exception. One example is a DBNull in a Boolean column, which Field(Of
          ' Boolean) cannot read.
          Throw New Exception("Linq filtering exception for DispatchOrder_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so it is only called when at least one row
        ' matched.
        If results IsNot Nothing AndAlso results.Count > 0 Then ' Does the masterdata match the filter?
          c.MasterData = results.CopyToDataTable ' Yes
        Else
          ' Clone copies the columns but no rows, so callers still get a table with the full
          ' schema when nothing matches.
          c.MasterData = MasterData.Clone ' No, so return an empty DataTable
        End If

      Else ' No, we shouldn't be filtering so just copy all the masterdata into the new object
        ' Copy duplicates both the schema and the rows, so the new item never shares a DataTable
        ' instance with this one.
        c.MasterData = MasterData.Copy
      End If

      ' The caller receives an independent item whose MasterData holds the matching rows, no rows,
      ' or a full copy.
      Return c

    End Function
  End Class

End Namespace
