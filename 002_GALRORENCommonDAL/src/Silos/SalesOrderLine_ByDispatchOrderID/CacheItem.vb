' Holds one cached result set of sales order lines for a dispatch order, together with the four
' integer filters that produced it. SQLParameters turns those filters into stored-procedure input
' parameters, and LinqParameters returns a separate list of the same parameters. ApplyLinq builds
' a new CacheItem from this master item by filtering its MasterData rows in memory on asset type,
' asset model and approval status. The new item keeps the master's dispatch order and cache
' metadata. The Fields module supplies the column names that the filter reads.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Helpers

Namespace Silos.SalesOrderLine_ByDispatchOrderID
  Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Each filter is nullable. Nothing means the filter is not applied, both as a parameter value
    ''' and in ApplyLinq.
    ''' </summary>
    Public Property AssetTypeID As Integer?
    Public Property DispatchOrderID As Integer?
    Public Property AssetModelID As Integer?
    Public Property DispatchApprovedStatusID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' Builds a new list of new parameter objects on every read, always four Int input
        ' parameters in this order, so changing the returned list never touches the item.
        Return New List(Of SqlParameter) From {
          Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
          Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
          Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
          Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchApprovedStatusID", SqlDbType.Int, ParameterDirection.Input, DispatchApprovedStatusID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        ' Returns a separate list holding the same parameters as SQLParameters.
        Dim RevisedList As New List(Of SqlParameter)
        RevisedList.AddRange(SQLParameters)
        Return RevisedList
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal AssetTypeID As Integer?, ByVal DispatchOrderID As Integer?, ByVal AssetModelID As Integer?, ByVal DispatchApprovedStatusID As Integer?)
      Me.AssetTypeID = AssetTypeID
      Me.DispatchOrderID = DispatchOrderID
      Me.AssetModelID = AssetModelID
      Me.DispatchApprovedStatusID = DispatchApprovedStatusID
    End Sub

    ''' <summary>
    ''' Returns a filtered copy and leaves this item unchanged. The three arguments replace the
    ''' master's filters outright, so passing Nothing clears a filter, while DispatchOrderID always
    ''' stays the master's. Example: if the master holds rows with ASSETTYPEID 1, 2 and 3, then
    ''' ApplyLinq(2, Nothing, Nothing) keeps only the type-2 rows, whatever their model or status.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetTypeID As Integer?, ByVal AssetModelID As Integer?, ByVal DispatchApprovedStatusID As Integer?) As CacheItem

      Dim Revised As New CacheItem(Me.AssetTypeID, DispatchOrderID, Me.AssetModelID, Me.DispatchApprovedStatusID)


      Revised.AssetTypeID = AssetTypeID
      Revised.AssetModelID = AssetModelID
      Revised.DispatchApprovedStatusID = DispatchApprovedStatusID



      '
      ' Carry over cache info from master
      '
      Revised.CacheItemID = CacheItemID
      ' The derived item keeps the master's ID, expiry time and proc details, so it expires at the
      ' same moment as the master rather than starting a new expiry period.
      Revised.CacheExpiryMins = CacheExpiryMins
      Revised.ExpiryDateTime = ExpiryDateTime
      Revised.ProcName = ProcName
      Revised.RootName = RootName
      Revised.RootDisplayName = RootDisplayName
      Revised.IsMaxRows = IsMaxRows

      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim LinqCandidates As IEnumerable(Of DataRow)
        Try

          ' ToList reads the rows here, inside the Try, before they are counted and copied below. A
          ' row whose column is DBNull gives a Nothing comparison, which Where treats as False.
          ' Such rows are dropped whenever that column is filtered.
          LinqCandidates = (From row As DataRow In MasterData
                           Where (Revised.AssetTypeID Is Nothing OrElse (Not Revised.AssetTypeID Is Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = Revised.AssetTypeID)) AndAlso
                                 (Revised.AssetModelID Is Nothing OrElse (Not Revised.AssetModelID Is Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = Revised.AssetModelID)) AndAlso
                                 (Revised.DispatchApprovedStatusID Is Nothing OrElse (Not Revised.DispatchApprovedStatusID Is Nothing AndAlso row.Field(Of Integer?)(Fields.DISPATCHAPPROVEDSTATUSID) = Revised.DispatchApprovedStatusID))
                           Select row).ToList()

        Catch ex As Exception
          ' Any failure while reading or comparing rows, such as a column missing from MasterData,
          ' is rethrown with the silo name, and the original is kept as the inner exception.
          Throw New Exception("Linq filtering exception for SalesOrderLine_ByDispatchOrderID", ex)
        End Try

        '
        ' Copy the result table
        '
        If Not LinqCandidates Is Nothing AndAlso LinqCandidates.Count > 0 Then
          ' CopyToDataTable throws on an empty sequence, hence the count check. An empty result
          ' instead gets Clone, which copies the columns with no rows, so callers still see the
          ' schema.
          Revised.MasterData = LinqCandidates.CopyToDataTable()
        Else
          Revised.MasterData = MasterData.Clone()
        End If

      Else

        '
        ' Copy all data
        '
        Revised.MasterData = MasterData.Copy()

      End If

      Return Revised

    End Function

  End Class

  ''' <summary>
  ''' Upper-case column names of the result set, read by ApplyLinq through row.Field. They are
  ''' public module fields rather than constants, so every caller shares the same values.
  ''' </summary>
  Public Module Fields

    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public ASSETID As String = "ASSETID"
    Public SALESORDERID As String = "SALESORDERID"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public DISPATCHEDTEXT As String = "DISPATCHEDTEXT"
    Public DISPATCHAPPROVEDSTATUSNAME As String = "DISPATCHAPPROVEDSTATUSNAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public DISPATCHAPPROVEDSTATUSID As String = "DISPATCHAPPROVEDSTATUSID"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public DISPATCHLAYERSTOCKLOCATIONFULLNAME As String = "DISPATCHLAYERSTOCKLOCATIONFULLNAME"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public DISPATCHAPPROVEDDATE As String = "DISPATCHAPPROVEDDATE"
    Public DISPATCHAPPROVEDUSERINITIALS As String = "DISPATCHAPPROVEDUSERINITIALS"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"

  End Module

End Namespace
