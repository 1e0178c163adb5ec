Namespace Silos.SalesOrderLine_Destroyed_ReportList
	''' <summary>
	''' Declares an empty public class with no members, state or behaviour.
	''' </summary>
	Public Class CacheExpiry

	End Class
End Namespace
