Imports GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList

Namespace Silos.SalesOrderLine_UndoDispatchApprovalList
''' <summary>
''' This class describes a cache expiry node. It is a STUB until Cache implemented
''' </summary>
''' <remarks></remarks>
Public Class CacheExpiry
	
End Class
End Namespace
