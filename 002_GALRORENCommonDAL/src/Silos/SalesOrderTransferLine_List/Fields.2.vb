Namespace Silos.SalesOrderTransferLine_List
  ''' <summary>
  ''' Column names shared by the transfer line result sets and used as DataRow keys. If a column is
  ''' renamed in a procedure, the matching value here must change with it.
  ''' </summary>
  Public Module Fields

#Region " Constants "

    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SALESORDERTRANSFERLINEID As String = "SALESORDERTRANSFERLINEID"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public TRANSFERFROMSALESORDERLINEID As String = "TRANSFERFROMSALESORDERLINEID"
    ''' <summary>
    ''' ApplyLinq reads this column as Integer?, so it must hold an int or DBNull, or the filter
    ''' throws InvalidCastException.
    ''' </summary>
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETID As String = "ASSETID"
    Public CURRENTSALESORDERID As String = "CURRENTSALESORDERID"
    Public CURRENTSERVICECONTRACTID As String = "CURRENTSERVICECONTRACTID"
    Public CURRENTSERVICECONTRACTNAME As String = "CURRENTSERVICECONTRACTNAME"
    Public HASTRANSFERTOSERVICECONTRACT As String = "HASTRANSFERTOSERVICECONTRACT"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public SUGGESTEDOWNERCLIENTID As String = "SUGGESTEDOWNERCLIENTID"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
    Public TRANSFERTOSERVICECONTRACTNAME As String = "TRANSFERTOSERVICECONTRACTNAME"

#End Region

  End Module
End Namespace
