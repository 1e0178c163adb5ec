Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_RepatriationTransferList

  ''' <summary>
  ''' Cache entry for the repatriation transfer list. Its properties are the stored-procedure inputs
  ''' and also the filter values for ApplyLinq.
  ''' </summary>
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "
    Public Property AssetModelID() As Integer?
    Public Property AssetSerialNo() As String
    Public Property AssetTypeID() As Integer?
    Public Property CurrentSalesOrderID() As Integer?
    Public Property CurrentServiceContractID() As Integer?
    Public Property FilterAssetStatusID() As Integer?
    ''' <summary>
    ''' A plain Boolean, so unlike the nullable inputs it cannot mean "not supplied". False is the
    ''' neutral value for ApplyLinq.
    ''' </summary>
    Public Property IsNotPendingTransfer() As Boolean
    Public Property LocationID() As Integer?
    Public Property ManufacturerID() As Integer?
    Public Property OwnerClientID() As Integer?
    Public Property SalesOrderID() As Integer?
    Public Property StockCageStockLocationName() As String
    Public Property ConsignmentClientID() As Integer?
    Public Property HandlingUnitStockLocationName() As String
    Public Property CriticalFailureCategoryID() As Integer?
#End Region

#Region " Methods "
    ''' <summary>
    ''' Builds a new list on every read, with one input parameter for every property. The names and
    ''' types must match the stored procedure's parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)

        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrentSalesOrderID", SqlDbType.Int, ParameterDirection.Input, CurrentSalesOrderID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrentServiceContractID", SqlDbType.Int, ParameterDirection.Input, CurrentServiceContractID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsNotPendingTransfer", SqlDbType.Bit, ParameterDirection.Input, IsNotPendingTransfer))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID))

        Return params
      End Get
    End Property
    ''' <summary>
    ''' Always a fresh copy of SQLParameters, so it always holds fifteen entries and the Count check
    ''' in ApplyLinq is always true.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)

        params.AddRange(Me.SQLParameters)

        Return params
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' ApplyLinq clones through this constructor by position, so the argument order must stay in
    ''' step with that call.
    ''' </summary>
    Public Sub New(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal AssetTypeID As Integer?, ByVal CurrentSalesOrderID As Integer?, ByVal CurrentServiceContractID As Integer?, ByVal FilterAssetStatusID As Integer?, ByVal IsNotPendingTransfer As Boolean, ByVal LocationID As Integer?, ByVal ManufacturerID As Integer?, ByVal OwnerClientID As Integer?, ByVal SalesOrderID As Integer?, ByVal StockCageStockLocationName As String, ByVal ConsignmentClientID As Integer?, ByVal HandlingUnitStockLocationName As String, ByVal CriticalFailureCategoryID As Integer?)
      MyBase.New()

      Me.AssetModelID = AssetModelID
      Me.AssetSerialNo = AssetSerialNo
      Me.AssetTypeID = AssetTypeID
      Me.CurrentSalesOrderID = CurrentSalesOrderID
      Me.CurrentServiceContractID = CurrentServiceContractID
      Me.FilterAssetStatusID = FilterAssetStatusID
      Me.IsNotPendingTransfer = IsNotPendingTransfer
      Me.LocationID = LocationID
      Me.ManufacturerID = ManufacturerID
      Me.OwnerClientID = OwnerClientID
      Me.SalesOrderID = SalesOrderID
      Me.StockCageStockLocationName = StockCageStockLocationName
      Me.ConsignmentClientID = ConsignmentClientID
      Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName
      Me.CriticalFailureCategoryID = CriticalFailureCategoryID

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a clone of this cache item but with a the MasterData property filtered by the parameter values provided
    ''' </summary>
    ''' <returns>A filtered CacheItem</returns>
    ''' <remarks>This local area of this function is hard coded.  On changing the Item Class properties the hard code will need updating MANUALLY</remarks>
    ''' ----------------------------------------------------------------------------
    Public Function ApplyLinq(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal CurrentSalesOrderID As Integer?, ByVal CurrentServiceContractID As Integer?, ByVal IsNotPendingTransfer As Boolean, ByVal ManufacturerID As Integer?, ByVal HandlingUnitStockLocationName As String, ByVal CriticalFailureCategoryID As Integer?) As CacheItem

      Dim result As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.CacheItem

      'NOTE:  This is the hard coded section

      'clone the item 
      result = New SalesOrderLine_RepatriationTransferList.CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.CurrentSalesOrderID, Me.CurrentServiceContractID, Me.FilterAssetStatusID, Me.IsNotPendingTransfer, Me.LocationID, Me.ManufacturerID, Me.OwnerClientID, Me.SalesOrderID, Me.StockCageStockLocationName, Me.ConsignmentClientID, Me.HandlingUnitStockLocationName, Me.CriticalFailureCategoryID)

      'Apply the filter values to the cloned item
      result.AssetModelID = AssetModelID
      ' Only these eight values act as filters. AssetTypeID, FilterAssetStatusID, LocationID,
      ' OwnerClientID, SalesOrderID, StockCageStockLocationName and ConsignmentClientID keep this
      ' item's values, and rows are not filtered on them.
      result.AssetSerialNo = AssetSerialNo
      result.CurrentSalesOrderID = CurrentSalesOrderID
      result.CurrentServiceContractID = CurrentServiceContractID
      ' False applies no filter. True keeps only rows whose ISNOTPENDINGTRANSFER is True, so a row
      ' with a null value in that column cannot be read here.
      result.IsNotPendingTransfer = IsNotPendingTransfer
      result.ManufacturerID = ManufacturerID
      result.HandlingUnitStockLocationName = HandlingUnitStockLocationName
      result.CriticalFailureCategoryID = CriticalFailureCategoryID


      ' Carries the cache identity, expiry and procedure details over, so the filtered copy is
      ' treated as the same cached query.
      result.CacheItemID = CacheItemID
      result.CacheExpiryMins = CacheExpiryMins
      result.ExpiryDateTime = ExpiryDateTime
      result.ProcName = ProcName
      result.RootName = RootName
      result.RootDisplayName = RootDisplayName
      result.IsMaxRows = IsMaxRows


      ' apply the filter only if there are LINQ parameters
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim query As IEnumerable(Of DataRow)
        Try
          ' A Nothing filter value skips its condition. When a nullable ID is set, the comparison
          ' with a null column gives Nothing, so Where drops that row. Serial number and
          ' handling-unit names compare case-insensitively through ToUpper, and a null column
          ' counts as "". For example, filter "ab12" matches "AB12", and a null serial matches
          ' only a filter of "".
          query = From row In MasterData
                  Where (result.AssetModelID Is Nothing OrElse (result.AssetModelID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = result.AssetModelID)) _
                  AndAlso (result.AssetSerialNo Is Nothing OrElse (result.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = result.AssetSerialNo.ToUpper)) _
                  AndAlso (result.CurrentSalesOrderID Is Nothing OrElse (result.CurrentSalesOrderID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CURRENTSALESORDERID) = result.CurrentSalesOrderID)) _
                  AndAlso (result.CurrentServiceContractID Is Nothing OrElse (result.CurrentServiceContractID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CURRENTSERVICECONTRACTID) = result.CurrentServiceContractID)) _
                  AndAlso (result.IsNotPendingTransfer = False OrElse (result.IsNotPendingTransfer AndAlso row.Field(Of Boolean)(Fields.ISNOTPENDINGTRANSFER))) _
                  AndAlso (result.ManufacturerID Is Nothing OrElse (result.ManufacturerID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MANUFACTURERID) = result.ManufacturerID)) _
                  AndAlso (result.HandlingUnitStockLocationName Is Nothing OrElse (result.HandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.HANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = result.HandlingUnitStockLocationName.ToUpper)) _
                  AndAlso (result.CriticalFailureCategoryID Is Nothing OrElse (result.CriticalFailureCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CRITICALFAILURECATEGORYID) = result.CriticalFailureCategoryID)) _
                  Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for SalesOrderLine_RepatriationTransferList", ex)
        End Try

        ' The query is deferred, so Count runs the filter once and CopyToDataTable runs it again.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          result.MasterData = query.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence. Clone instead gives the same columns with
          ' no rows, so callers always get a table with the expected schema.
          result.MasterData = Me.MasterData.Clone
        End If

      Else
        ' Copy duplicates both schema and rows, so changes to the returned table do not reach this
        ' item's MasterData.
        result.MasterData = Me.MasterData.Copy
      End If

      Return result

    End Function

#End Region

  End Class

  ''' <summary>
  ''' Column names that ApplyLinq reads with row.Field. They must match the columns the stored
  ''' procedure returns, or the lookups fail at run time.
  ''' </summary>
  Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public CURRENTSALESORDERID As String = "CURRENTSALESORDERID"
    Public CURRENTSERVICECONTRACTID As String = "CURRENTSERVICECONTRACTID"
    Public CURRENTSERVICECONTRACTNAME As String = "CURRENTSERVICECONTRACTNAME"
    Public FILTERASSETSTATUSID As String = "FILTERASSETSTATUSID"
    Public ISNOTPENDINGTRANSFER As String = "ISNOTPENDINGTRANSFER"
    Public ISPENDINGTRANSFER As String = "ISPENDINGTRANSFER"
    Public ISSELECTED As String = "ISSELECTED"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public OWNERCLIENTID As String = "OWNERCLIENTID"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public PENDINGTRANSFERSALESORDERID As String = "PENDINGTRANSFERSALESORDERID"
    Public PENDINGTRANSFERSALESORDERNO As String = "PENDINGTRANSFERSALESORDERNO"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
    Public CRITICALFAILURECATEGORYID As String = "CRITICALFAILURECATEGORYID"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
  End Module

End Namespace
