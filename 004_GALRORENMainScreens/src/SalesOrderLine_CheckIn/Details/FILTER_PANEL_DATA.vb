' Filter panel validation that accepts any fields, returning True without inspecting them.
Imports DatabaseAccess

Namespace SalesOrderLine_CheckIn.Details
Module FILTER_PANEL_DATA

    Function IsValid(ByVal fields As Fields) As Boolean
        Return True
    End Function

End Module
End Namespace
