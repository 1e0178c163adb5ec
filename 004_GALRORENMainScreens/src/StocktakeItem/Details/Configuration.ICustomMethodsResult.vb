Namespace StocktakeItem.Details
  Partial Public Class Configuration


  End Class

End Namespace
