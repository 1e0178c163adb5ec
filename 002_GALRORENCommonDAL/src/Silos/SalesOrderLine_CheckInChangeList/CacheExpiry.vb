' Declares an empty class in this silo's namespace; it holds no state and has no members.
Namespace Silos.SalesOrderLine_CheckInChangeList
Public Class CacheExpiry
#Region "constructors and destructors"

#End Region

#Region "variables / class level variables"

#End Region

#Region "properties"

#End Region

#Region "methods"

#End Region

#Region "child routines"

#End Region

End Class
End Namespace
