' Holds upper-case name strings for the stock cage asset movement list, each spelled the same as
' its own identifier, so code can refer to a name without repeating the literal. They are Public
' module fields rather than constants, so any code can reassign them.
Namespace Silos.Movement_StockCageAssetList

Public Module Fields
  Public ADDEDTEXT As String = "ADDEDTEXT"
  Public ASSETMODELNAME As String = "ASSETMODELNAME"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ASSETTYPENAME As String = "ASSETTYPENAME"
  Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
  Public FILTERSTOCKCAGESTOCKLOCATIONID As String = "FILTERSTOCKCAGESTOCKLOCATIONID"
  Public FROMSTOCKLOCATIONFULLNAME As String = "FROMSTOCKLOCATIONFULLNAME"
  Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
  Public MOVEMENTID As String = "MOVEMENTID"
  Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
  Public SALESORDERNO As String = "SALESORDERNO"
  Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
  Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"
  Public HASSTOCKTAKEID As String = "HASSTOCKTAKEID"
  Public STOCKTAKEID As String = "STOCKTAKEID"
  Public STOCKTAKEREF As String = "STOCKTAKEREF"
  Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
End Module

End Namespace
