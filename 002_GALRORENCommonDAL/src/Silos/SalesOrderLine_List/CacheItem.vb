' Holds one cached result of the sales-order line list query together with the five arguments that
' produced it. SQLParameters turns those arguments into the procedure's input parameters, and
' API.Get compares the stored values when deciding whether a cached entry can be reused. ApplyLinq
' then builds a new item for the caller. It copies the entry's metadata, substitutes the requested
' status, contract and service-type values, and filters MasterData by them using the column names
' in Fields, so the cached entry's own table is only read.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Constants

Namespace Silos.SalesOrderLine_List

Public Class CacheItem
  Inherits Framework.CacheItem

#Region "Properties & Constructors"

  ''' <summary>
  ''' These five values record the arguments of the load. ApplyLinq replaces the status, contract
  ''' and service-type values on its returned item with the request's values.
  ''' </summary>
  Public Property SalesOrderID As Integer?
  Public Property AssetStatusID As Integer?
  Public Property FilterAssetMatchTypeID As Integer?
  Public Property OriginalServiceContractID As Integer?
  Public Property OriginalServiceTypeID As Integer?
  ''' <summary>
  ''' Built afresh on each read, with the five values as Int inputs named after the properties and
  ''' always in the same order. A Nothing value is passed to CreateParameter unchanged.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        Dim p As List(Of SqlParameter) = New List(Of SqlParameter)

  p.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
  p.Add(DAL.Helpers.ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, AssetStatusID))
  p.Add(DAL.Helpers.ParameterHelper.CreateParameter("FilterAssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, FilterAssetMatchTypeID))
  p.Add(DAL.Helpers.ParameterHelper.CreateParameter("OriginalServiceContractID", SqlDbType.Int, ParameterDirection.Input, OriginalServiceContractID))
  p.Add(DAL.Helpers.ParameterHelper.CreateParameter("OriginalServiceTypeID", SqlDbType.Int, ParameterDirection.Input, OriginalServiceTypeID))

        Return p
    End Get
  End Property

  ''' <summary>
  ''' A separate list holding every entry of SQLParameters. ApplyLinq uses its count to decide
  ''' whether to filter.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
          Dim p As List(Of SqlParameter) = New List(Of SqlParameter)
          p.AddRange(SQLParameters)

          Return p
      End Get
  End Property

  ''' <summary>
  ''' The parameterless form leaves all five values as Nothing.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Sub New(SalesOrderID As Integer?, AssetStatusID As Integer?, FilterAssetMatchTypeID As Integer?, OriginalServiceContractID As Integer?, OriginalServiceTypeID As Integer?)
    Me.SalesOrderID = SalesOrderID
    Me.AssetStatusID = AssetStatusID
    Me.FilterAssetMatchTypeID = FilterAssetMatchTypeID
    Me.OriginalServiceContractID = OriginalServiceContractID
    Me.OriginalServiceTypeID = OriginalServiceTypeID
  End Sub

#End Region

#Region "Functions"

  ''' <summary>
  ''' The arguments are the request's values, not the cached ones. Every branch assigns the result a
  ''' new DataTable, so callers can change it without altering the cached entry.
  ''' </summary>
  Public Function ApplyLinq(AssetStatusID As Integer?, OriginalServiceContractID As Integer?, OriginalServiceTypeID As Integer?) As CacheItem

      ' SalesOrderID and FilterAssetMatchTypeID keep the cached values, which API.Get has already
      ' required to equal the request's.
      Dim filteredCacheItem As New CacheItem(Me.SalesOrderID,Me.AssetStatusID,Me.FilterAssetMatchTypeID,Me.OriginalServiceContractID,Me.OriginalServiceTypeID)
      filteredCacheItem.AssetStatusID = AssetStatusID
      filteredCacheItem.OriginalServiceContractID = OriginalServiceContractID
      filteredCacheItem.OriginalServiceTypeID = OriginalServiceTypeID
      ' ID, expiry and IsMaxRows are carried over so the caller can tell which entry and which
      ' truncation state the rows came from.
      filteredCacheItem.CacheItemID = Me.CacheItemID
      filteredCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      filteredCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      filteredCacheItem.ProcName = Me.ProcName
      filteredCacheItem.RootName = Me.RootName
      filteredCacheItem.RootDisplayName = Me.RootDisplayName
      filteredCacheItem.IsMaxRows = Me.IsMaxRows

      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
          Dim filteredRows As IEnumerable(Of DataRow)
          ' A row whose column is DBNull yields Nothing, and Nothing compared with 3 is not True.
          ' Such rows are therefore dropped whenever that filter has a value.
          Try
              ' For example, AssetStatusID 3 keeps only rows whose ASSETSTATUSID is 3, while
              ' Nothing keeps every row. ToList runs the query here: rows are read and Field
              ' conversions run inside the Try, not at Count and CopyToDataTable below.
              filteredRows = (From row In Me.MasterData
                             Where (Not filteredCacheItem.AssetStatusID.HasValue OrElse row.Field(Of Integer?)(Fields.ASSETSTATUSID) = filteredCacheItem.AssetStatusID) AndAlso
                                   (Not filteredCacheItem.OriginalServiceContractID.HasValue OrElse row.Field(Of Integer?)(Fields.ORIGINALSERVICECONTRACTID) = filteredCacheItem.OriginalServiceContractID) AndAlso
                                   (Not filteredCacheItem.OriginalServiceTypeID.HasValue OrElse row.Field(Of Integer?)(Fields.ORIGINALSERVICETYPEID) = filteredCacheItem.OriginalServiceTypeID)
                             Select row).ToList()

          Catch ex As Exception
              ' Any failure while reading the three columns, such as a missing column or a
              ' non-integer value, is rethrown wrapped. API.Get has no Catch around this call, so
              ' the exception reaches Get's caller after the hourglass is hidden.
              Throw New Exception("Linq filtering exception for SalesOrderLine_List", ex)
          End Try

          ' CopyToDataTable throws on an empty sequence, so when nothing matches the code falls
          ' back to Clone. That gives the same columns with zero rows, which keeps the schema for
          ' callers.
          If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
              filteredCacheItem.MasterData = filteredRows.CopyToDataTable
          Else
              filteredCacheItem.MasterData = Me.MasterData.Clone
          End If
      Else
          ' Without parameters the whole table is copied, so the caller still receives its own
          ' table.
          filteredCacheItem.MasterData = MasterData.Copy
      End If

      Return filteredCacheItem

  End Function

#End Region

End Class

''' <summary>
''' Column names of the procedure's result set. ApplyLinq reads ASSETSTATUSID,
''' ORIGINALSERVICECONTRACTID and ORIGINALSERVICETYPEID through them, and these names must match the
''' returned columns for Field to find them.
''' </summary>
Public Module Fields

	Public ASSETSERIALNO As String = "ASSETSERIALNO"
	Public SALESORDERID As String = "SALESORDERID"
	Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
	Public ASSETSTATUSID As String = "ASSETSTATUSID"
	Public ASSETID As String = "ASSETID"
	Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
	Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
	Public CLIENTPALLETREF As String = "CLIENTPALLETREF"
	Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
	Public DISPATCHORDERID As String = "DISPATCHORDERID"
	Public DISPATCHORDERNOTEXT As String = "DISPATCHORDERNOTEXT"
	Public HASDISPATCHORDERID As String = "HASDISPATCHORDERID"
	Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
	Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
	Public MODULESERIALNO As String = "MODULESERIALNO"
	Public SALESORDERLINEID As String = "SALESORDERLINEID"
	Public SALESORDERNO As String = "SALESORDERNO"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public FILTERASSETMATCHTYPEID As String = "FILTERASSETMATCHTYPEID"
	Public TRANSFERFROMORIGINATORCLIENTNAME As String = "TRANSFERFROMORIGINATORCLIENTNAME"
	Public TRANSFERFROMSALESORDERID As String = "TRANSFERFROMSALESORDERID"
	Public TRANSFERFROMSALESORDERNO As String = "TRANSFERFROMSALESORDERNO"
	Public TRANSFERTOSALESORDERID As String = "TRANSFERTOSALESORDERID"
	Public TRANSFERTOSALESORDERNO As String = "TRANSFERTOSALESORDERNO"
	Public HASASSETID As String = "HASASSETID"
	Public HASTRANSFERFROMSALESORDERID As String = "HASTRANSFERFROMSALESORDERID"
	Public HASTRANSFERTOSALESORDERID As String = "HASTRANSFERTOSALESORDERID"
	Public HASDROPDOWN As String = "HASDROPDOWN"
	Public ORIGINALASSETMODELNAME As String = "ORIGINALASSETMODELNAME"
	Public ORIGINALASSETTYPENAME As String = "ORIGINALASSETTYPENAME"
	Public ORIGINALMANUFACTURERNAME As String = "ORIGINALMANUFACTURERNAME"
	Public ORIGINALMANUFACTUREYEAR As String = "ORIGINALMANUFACTUREYEAR"
	Public ORIGINALSERVICECONTRACTID As String = "ORIGINALSERVICECONTRACTID"
	Public ORIGINALSERVICECONTRACTNAME As String = "ORIGINALSERVICECONTRACTNAME"
	Public ORIGINALSERVICETYPEID As String = "ORIGINALSERVICETYPEID"
	Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
	Public HASSERVICECONTRACTID As String = "HASSERVICECONTRACTID"
	Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
	Public HASORIGINALSERVICECONTRACTID As String = "HASORIGINALSERVICECONTRACTID"
	Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
	Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
	Public RETURNREASONNAME As String = "RETURNREASONNAME"
	Public TRACKINGCODE As String = "TRACKINGCODE"
	Public SALESORDERLINEINVOICESTATUSNAME As String = "SALESORDERLINEINVOICESTATUSNAME"

End Module
End Namespace
