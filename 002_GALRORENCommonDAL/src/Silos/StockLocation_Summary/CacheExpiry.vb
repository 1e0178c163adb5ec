' Declares an empty class whose only member is a parameterless constructor.
Imports System.Data.Common


Namespace Silos.StockLocation_Summary

  Public Class CacheExpiry

    Public Sub New()
      MyBase.New()
    End Sub

  End Class

End Namespace
