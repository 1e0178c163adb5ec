' Column-name strings for stocktake status rows, each equal to its own name.
Namespace Silos.StocktakeStatus
Public Module Fields
    Public STOCKTAKESTATUSID As String = "STOCKTAKESTATUSID"
    Public STOCKTAKESTATUSNAME As String = "STOCKTAKESTATUSNAME"
End Module
End Namespace
