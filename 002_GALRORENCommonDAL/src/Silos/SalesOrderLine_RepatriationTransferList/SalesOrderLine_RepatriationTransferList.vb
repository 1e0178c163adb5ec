' Narrows a cached repatriation transfer list to the rows that match caller-supplied filter
' values, returning a new cache item rather than altering the cached one. ApplyLinq builds the new
' item from this item's constructor values and overwrites the eight filterable values. It then
' copies the cache bookkeeping and filters MasterData only when LinqParameters holds entries. The
' Fields module supplies the column names the filter reads from each row, so its strings must
' match the MasterData column names.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_RepatriationTransferList

  Partial Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "
#End Region

#Region " Methods "



    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a clone of this cache item but with a the MasterData property filtered by the parameter values provided
    ''' </summary>
    ''' <returns>A filtered CacheItem</returns>
    ''' <remarks>This local area of this function is hard coded.  On changing the Item Class properties the hard code will need updating MANUALLY</remarks>
    ''' ----------------------------------------------------------------------------
    Public Function ApplyLinq(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal CurrentSalesOrderID As Integer?, ByVal CurrentServiceContractID As Integer?, ByVal IsNotPendingTransfer As Boolean, ByVal ManufacturerID As Integer?, ByVal HandlingUnitStockLocationName As String, ByVal CriticalFailureCategoryID As Integer?) As CacheItem

      ' result starts with this item's values for the properties that are not parameters, such as
      ' AssetTypeID, LocationID and OwnerClientID, and then takes the eight parameter values
      ' exactly as passed, Nothing included.
      Dim result As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.CacheItem

      'NOTE:  This is the hard coded section

      'clone the item 
      result = New SalesOrderLine_RepatriationTransferList.CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.CurrentSalesOrderID, Me.CurrentServiceContractID, Me.FilterAssetStatusID, Me.IsNotPendingTransfer, Me.LocationID, Me.ManufacturerID, Me.OwnerClientID, Me.SalesOrderID, Me.StockCageStockLocationName, Me.ConsignmentClientID, Me.HandlingUnitStockLocationName, Me.CriticalFailureCategoryID)

      'Apply the filter values to the cloned item
      result.AssetModelID = AssetModelID
      ' In the filter below, a Nothing value, or False for IsNotPendingTransfer, means that column
      ' is not filtered at all.
      result.AssetSerialNo = AssetSerialNo
      result.CurrentSalesOrderID = CurrentSalesOrderID
      result.CurrentServiceContractID = CurrentServiceContractID
      result.IsNotPendingTransfer = IsNotPendingTransfer
      result.ManufacturerID = ManufacturerID
      result.HandlingUnitStockLocationName = HandlingUnitStockLocationName
      result.CriticalFailureCategoryID = CriticalFailureCategoryID


      ' Cache bookkeeping is copied unchanged, so the filtered item carries the same ID, expiry
      ' time, procedure and root names as the source.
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
        ' ToList forces the query to run here. Any failure while reading a row therefore surfaces
        ' inside this Try, such as a DBNull in ISNOTPENDINGTRANSFER read as a non-nullable
        ' Boolean, or a column name that MasterData lacks.
        Try
          ' Each clause passes a row when its filter value is Nothing and otherwise compares it
          ' with the row. Strings are compared upper-cased, with a null cell read as empty.
          ' Example: ManufacturerID 7, AssetSerialNo "ab12", IsNotPendingTransfer False and all
          ' else Nothing keeps only rows with MANUFACTURERID 7 and serial AB12 in any letter case.
          query = (From row In MasterData
                  Where (result.AssetModelID Is Nothing OrElse (result.AssetModelID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = result.AssetModelID)) _
                  AndAlso (result.AssetSerialNo Is Nothing OrElse (result.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = result.AssetSerialNo.ToUpper)) _
                  AndAlso (result.CurrentSalesOrderID Is Nothing OrElse (result.CurrentSalesOrderID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CURRENTSALESORDERID) = result.CurrentSalesOrderID)) _
                  AndAlso (result.CurrentServiceContractID Is Nothing OrElse (result.CurrentServiceContractID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CURRENTSERVICECONTRACTID) = result.CurrentServiceContractID)) _
                  AndAlso (result.IsNotPendingTransfer = False OrElse (result.IsNotPendingTransfer AndAlso row.Field(Of Boolean)(Fields.ISNOTPENDINGTRANSFER))) _
                  AndAlso (result.ManufacturerID Is Nothing OrElse (result.ManufacturerID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MANUFACTURERID) = result.ManufacturerID)) _
                  AndAlso (result.HandlingUnitStockLocationName Is Nothing OrElse (result.HandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.HANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = result.HandlingUnitStockLocationName.ToUpper)) _
                  AndAlso (result.CriticalFailureCategoryID Is Nothing OrElse (result.CriticalFailureCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CRITICALFAILURECATEGORYID) = result.CriticalFailureCategoryID)) _
                  Select row).ToList()
        Catch ex As Exception
          ' The underlying error is kept as the inner exception beneath this generic message.
          Throw New Exception("Linq filtering exception for SalesOrderLine_RepatriationTransferList", ex)
        End Try

        ' The filter has already run inside the Try, so Count and CopyToDataTable read the list.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          ' CopyToDataTable creates a new table with the source columns and only the matching
          ' rows.
          result.MasterData = query.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone gives a
          ' table with the same columns and no rows.
          result.MasterData = Me.MasterData.Clone
        End If

      Else
        ' With no LinqParameters, no filtering happens even though result holds the parameter
        ' values. Copy returns every row in a separate table.
        result.MasterData = Me.MasterData.Copy
      End If

      Return result

    End Function

#End Region

  End Class

  ''' <summary>
  ''' These are column names looked up in MasterData rows, and ApplyLinq reads eight of them. They
  ''' are public fields rather than constants, so reassigning one at runtime changes which column
  ''' the filter reads.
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
    ''' <summary>
    ''' The filter reads this column as a non-nullable Boolean. ISPENDINGTRANSFER below is a
    ''' separate column that the filter does not use.
    ''' </summary>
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
