' Column-name strings for the AssetPreCheckIn_List result table, one per column, each holding its
' own upper-case name. Code can look up row fields by name with them instead of literals.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Imports System.Data.Common

Namespace Silos.AssetPreCheckIn_List
Public Module Fields
  Public ASSETPRECHECKINID As String = "ASSETPRECHECKINID"
  Public RETURNREASONNAME As String = "RETURNREASONNAME"
  Public TRACKINGCODE As String = "TRACKINGCODE"
  Public CLIENTID As String = "CLIENTID"
  Public ASSETPRECHECKINITEMCOUNT As String = "ASSETPRECHECKINITEMCOUNT"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
  Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
End Module
End Namespace
