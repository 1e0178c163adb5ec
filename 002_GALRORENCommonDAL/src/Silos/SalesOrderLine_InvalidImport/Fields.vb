' Column names for rows of imported sales order lines that failed validation, held as strings so
' that code reading those rows can refer to each column by name rather than by a typed literal.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_InvalidImport
''' <summary>
''' Each value is identical to its member name, so it matches a result-set column exactly.
''' </summary>
Public Module Fields
	Public ASSETMODELNAME As String = "ASSETMODELNAME"
	Public ASSETSERIALNO As String = "ASSETSERIALNO"
	Public ASSETTYPENAME As String = "ASSETTYPENAME"
	Public IMPORTORDERLINEID As String = "IMPORTORDERLINEID"
	Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
	Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
	Public ROWNO As String = "ROWNO"
	Public SALESORDERID As String = "SALESORDERID"
	Public ERRORMESSAGE As String = "ERRORMESSAGE"
	Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
	Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
	Public CLIENTPALLETREF As String = "CLIENTPALLETREF"
	Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
End Module
End Namespace
