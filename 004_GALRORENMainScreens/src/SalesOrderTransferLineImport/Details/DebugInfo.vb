Imports System.Runtime.CompilerServices

Namespace SalesOrderTransferLineImport.Details

	''' <summary>
	''' Debug-build trace called at the top of BusinessLogic methods (inside #If DEBUG): writes the
	''' calling method's name to the debug output.
	''' </summary>
	Friend Module DebugInfo

		Friend Sub OutputMethodName(<CallerMemberName> Optional methodName As String = Nothing)
			Debug.WriteLine(methodName)
		End Sub

	End Module

End Namespace
