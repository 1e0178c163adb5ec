' Declares an empty class with no properties, constructors or methods.
Namespace Silos.AssetEvent
    Public Class CacheExpiry

#Region "Properties"
#End Region

#Region "Constructors"
#End Region

#Region "Methods"
#End Region

    End Class
End Namespace
