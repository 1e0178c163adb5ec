Namespace Silos.StockLocation_DispatchPalletList

''' <summary>
''' Defines no column names for the list results.
''' </summary>
Public Module Fields

End Module

End Namespace
