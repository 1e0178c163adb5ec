' Main-tab filter validation that accepts any Fields, even Nothing, by always returning True.
Namespace ClientInvoice.Selector
Friend Module TAB_MAIN_FILTER_DATA
	Public Function IsValid(ByVal fields As Fields) As Boolean

		Return True
	End Function

End Module
End Namespace
