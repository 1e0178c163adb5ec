Namespace Silos.SalesOrderLine_UndoDispatchApprovalList


''' <summary>
''' Column names for the undo dispatch approval list. Each value is spelled exactly as its member
''' name, and each must match a column name returned for this list.
''' </summary>
Public Module Fields

  '**************************************************************************************************************************
  '*** WARNING: this code has been generated from scratch in VS and is fully IntelliSense compatible. This means that
  '*** field name constants can not be used in Select calls. However, it is highly recommended that you DO use field name 
  '*** constants in your Insert, Update and Upsert calls since this provides improved readability.
  '**************************************************************************************************************************

  Public ASSETID As String = "ASSETID"
  Public ASSETMODELID As String = "ASSETMODELID"
  Public ASSETMODELNAME As String = "ASSETMODELNAME"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ASSETTYPEID As String = "ASSETTYPEID"
  Public ASSETTYPENAME As String = "ASSETTYPENAME"
  ''' <summary>
  ''' This and DISPATCHAPPROVEDDATETIME below are two separate columns, and neither replaces the
  ''' other.
  ''' </summary>
  Public DISPATCHAPPROVEDDATE As String = "DISPATCHAPPROVEDDATE"
  Public ISINSTORAGE As String = "ISINSTORAGE"
  ''' <summary>
  ''' A column of its own beside ISINSTORAGE. It is not derived from ISINSTORAGE here.
  ''' </summary>
  Public ISNOTINSTORAGE As String = "ISNOTINSTORAGE"
  Public ISSELECTED As String = "ISSELECTED"
  Public LOCATIONID As String = "LOCATIONID"
  Public LOCATIONNAME As String = "LOCATIONNAME"
  Public MANUFACTURERID As String = "MANUFACTURERID"
  Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
  Public SALESORDERID As String = "SALESORDERID"
  Public SALESORDERLINEID As String = "SALESORDERLINEID"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  Public DISPATCHORDERID As String = "DISPATCHORDERID"
  Public DISPATCHAPPROVEDBYUID As String = "DISPATCHAPPROVEDBYUID"
  Public DISPATCHAPPROVEDDATETIME As String = "DISPATCHAPPROVEDDATETIME"
  Public DISPATCHAPPROVEDUSERINITIALS As String = "DISPATCHAPPROVEDUSERINITIALS"
  ''' <summary>
  ''' Only holds the column name UNDO. Nothing in this module performs an undo.
  ''' </summary>
  Public UNDO As String = "UNDO"
  Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
  Public REPATASSETDECISIONID As String = "REPATASSETDECISIONID"
  Public REPATASSETDECISIONNAME As String = "REPATASSETDECISIONNAME"
  Public SALESORDERNO As String = "SALESORDERNO"
  Public CRITICALFAILURECATEGORYID As String = "CRITICALFAILURECATEGORYID"
  Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
  Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
  Public DISPATCHAPPROVEDSTATUSNAME As String = "DISPATCHAPPROVEDSTATUSNAME"
  Public STOCKLOCATIONFULLNAME As String = "STOCKLOCATIONFULLNAME"
  Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"

End Module

End Namespace
