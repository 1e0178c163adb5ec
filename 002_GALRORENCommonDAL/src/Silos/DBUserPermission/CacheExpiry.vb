' Declares the CacheExpiry type for this namespace, and it has no members.
Namespace Silos.DBUserPermission
Public Class CacheExpiry

#Region "Constructors"

#End Region

#Region "Methods"

#End Region

#Region "Properties"

#End Region

End Class
End Namespace
