' Gives the column names of the stock cage asset list result set as shared strings, so code can
' read DataRow values by name without repeating literals. ApplyLinq in the stock cage cache item
' filters on STOCKLAYERSTOCKLOCATIONID through this module.
Namespace Silos.Asset_StockCageList
''' <summary>
''' Convenience string definitions for data columns obtained from the database 
''' </summary>
Public Module Fields
  ''' <summary>
  ''' Each value must equal a column name the stored procedure returns, because DataRow.Field looks
  ''' columns up by this string and throws if the column is missing.
  ''' </summary>
  Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
  Public ASSETMODELNAME As String = "ASSETMODELNAME"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
  Public ASSETTYPENAME As String = "ASSETTYPENAME"
  Public CRITICALFAILSERVICEITEMSHORTNOTES As String = "CRITICALFAILSERVICEITEMSHORTNOTES"
  Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
  Public SALESORDERNO As String = "SALESORDERNO"
  Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
  Public STOCKLAYERSTOCKLOCATIONID As String = "STOCKLAYERSTOCKLOCATIONID"
  Public STOCKLAYERSTOCKLOCATIONNAME As String = "STOCKLAYERSTOCKLOCATIONNAME"
  Public ASSETID As String = "ASSETID"
  Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
  Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
  Public MODELGROUPNAME As String = "MODELGROUPNAME"
  Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
  Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
End Module
End Namespace
