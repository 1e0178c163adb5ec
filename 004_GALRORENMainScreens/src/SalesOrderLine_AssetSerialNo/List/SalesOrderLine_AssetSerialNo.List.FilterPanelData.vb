' Accepts any filter panel state, since the check always returns True.
Namespace SalesOrderLine_AssetSerialNo.List
Friend Module FILTER_PANEL_DATA

    Public Function IsValid(ByVal fields As Fields) As Boolean
        Return True
    End Function

End Module
End Namespace
