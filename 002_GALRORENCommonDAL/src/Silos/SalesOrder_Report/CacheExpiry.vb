' Declares an empty CacheExpiry class with only a parameterless constructor.
Namespace Silos.SalesOrder_Report

    Public Class CacheExpiry

        Public Sub New()

            'Constructor

        End Sub

    End Class

End Namespace
