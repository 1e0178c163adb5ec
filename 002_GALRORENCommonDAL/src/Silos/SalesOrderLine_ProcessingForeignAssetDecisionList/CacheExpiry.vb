' Declares the CacheExpiry class in this namespace. The class holds no members.
Imports GALROREN.Common.DAL.Framework
Namespace Silos.SalesOrderLine_ProcessingForeignAssetDecisionList

	Public Class CacheExpiry

	End Class
End Namespace
