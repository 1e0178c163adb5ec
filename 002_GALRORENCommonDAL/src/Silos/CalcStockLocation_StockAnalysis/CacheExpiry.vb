' Declares an empty class with no members or behaviour.
Imports System.Timers

Namespace Silos.CalcStockLocation_StockAnalysis

    Public Class CacheExpiry

    End Class

End Namespace
