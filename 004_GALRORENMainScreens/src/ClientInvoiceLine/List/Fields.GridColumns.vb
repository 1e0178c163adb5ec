' Holds one shared GridColumn slot for each column of the client invoice line list, nested in the
' Fields partial class that implements IFields. Because every property is Shared, the structure is
' never instantiated and all code in the assembly reading Fields.Grid_Columns sees the same column
' objects. No property has an initializer, so each stays Nothing until something assigns it, and
' reading one earlier yields Nothing.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids

Namespace ClientInvoiceLine.List

  Partial Public Class Fields : Implements IFields

#Region "List Fields"

    Partial Friend Structure Grid_Columns
      ''' <summary>
      ''' These six upper-case COLUMN_ entries cover row state (valid, changed, deleted) and error
      ''' reporting (flag, button, text), kept apart from the invoice line data columns.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      ''' <summary>
      ''' Identifier and Has/Is flag columns, kept in alphabetical order; inserting a new one in
      ''' sequence keeps the block easy to scan.
      ''' </summary>
      Public Shared Property AssetID As GridColumn
      Public Shared Property AssetModelID As GridColumn
      Public Shared Property AssetTypeID As GridColumn
      Public Shared Property ClientID As GridColumn
      Public Shared Property ClientInvoiceGroupID As GridColumn
      Public Shared Property ClientInvoiceID As GridColumn
      Public Shared Property ClientInvoiceLineID As GridColumn
      Public Shared Property ClientPriceID As GridColumn
      Public Shared Property DestructionCertificateID As GridColumn
      Public Shared Property DispatchLoadID As GridColumn
      Public Shared Property HasClientInvoiceID As GridColumn
      Public Shared Property HasClientPrice As GridColumn
      Public Shared Property HasNoClientPrice As GridColumn
      Public Shared Property HazardGroupID As GridColumn
      Public Shared Property HazardousBatteryConsignmentClientID As GridColumn
      Public Shared Property InvoiceLineTypeID As GridColumn
      Public Shared Property IsAllResortAndPalletisation As GridColumn
      Public Shared Property IsAssetActivity As GridColumn
      Public Shared Property IsAssetStorage As GridColumn
      Public Shared Property IsTonneDestroyed As GridColumn
      Public Shared Property IsTransportInboundCostPlusBasis As GridColumn
      Public Shared Property IsTransportOutboundCostPlusBasis As GridColumn
      Public Shared Property SalesOrderID As GridColumn
      Public Shared Property ServiceContractID As GridColumn
      Public Shared Property SmartMeterGroupID As GridColumn
      Public Shared Property TrafficLightID As GridColumn

      ''' <summary>
      ''' Unlike the block above, this group is not alphabetical and mixes separator entries with
      ''' data columns, so a new column's place here should be chosen by its neighbours, not by
      ''' name.
      ''' </summary>
      Public Shared Property ClientName As GridColumn
      Public Shared Property InvoiceLineTypeName As GridColumn
      Public Shared Property ClientPriceRef As GridColumn
      Public Shared Property InvoiceRef As GridColumn
      Public Shared Property ProcessedDate As GridColumn
      Public Shared Property HazardousBatteryConsignmentClientName As GridColumn
      Public Shared Property ItemQty As GridColumn
      ''' <summary>
      ''' PreSeparator132087 and PostSeparator132083 enclose the asset type, asset model, smart
      ''' meter group and hazard group name columns.
      ''' </summary>
      Public Shared Property PreSeparator132087 As GridColumn
      Public Shared Property AssetTypeName As GridColumn
      Public Shared Property AssetModelName As GridColumn
      Public Shared Property SmartMeterGroupName As GridColumn
      Public Shared Property HazardGroupName As GridColumn
      Public Shared Property PostSeparator132083 As GridColumn
      Public Shared Property AssetSerialNo As GridColumn
      Public Shared Property ServiceContractName As GridColumn
      Public Shared Property ServiceItemName As GridColumn
      Public Shared Property FailureCode As GridColumn
      Public Shared Property SalesOrderNo As GridColumn
      Public Shared Property ClientInvoiceGroupName As GridColumn
      Public Shared Property DispatchOrderNo As GridColumn
      Public Shared Property DispatchLoadNo As GridColumn
      Public Shared Property StocktakeRef As GridColumn
      Public Shared Property CertificateNo As GridColumn
      ''' <summary>
      ''' PreSeparator132319 comes directly before the date-range group from FromDate to NoOfDays.
      ''' </summary>
      Public Shared Property PreSeparator132319 As GridColumn
      Public Shared Property FromDate As GridColumn
      Public Shared Property ToDate As GridColumn
      Public Shared Property CompositeStartDate As GridColumn
      Public Shared Property CompositeEndDate As GridColumn
      Public Shared Property NoOfDays As GridColumn
      Public Shared Property StockLocationName As GridColumn
      ''' <summary>
      ''' PreSeparator132076 is the final entry, following StockLocationName.
      ''' </summary>
      Public Shared Property PreSeparator132076 As GridColumn

    End Structure

#End Region

  End Class

End Namespace
