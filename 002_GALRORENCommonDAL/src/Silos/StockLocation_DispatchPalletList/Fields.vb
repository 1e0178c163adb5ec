Namespace Silos.StockLocation_DispatchPalletList

''' <summary>
''' Defines no column names for the list results.
''' </summary>
Partial Public Module Fields

End Module

End Namespace
