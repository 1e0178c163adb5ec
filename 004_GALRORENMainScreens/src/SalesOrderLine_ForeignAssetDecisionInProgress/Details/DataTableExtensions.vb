Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details
''' <summary>
''' The table check CustomMethods.Main_PreSave uses to warn that some selected assets have no
''' Service Contract. Written for this screen from its caller (SalesOrderLine_ForeignAssetDecisionInProgress.Details).
''' </summary>
Friend Module DataTableExtensions

    ''' <summary>
    ''' True when any row of the table holds no value in the column.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Function HasNullValue(Of T)(table As DataTable, columnName As String) As Boolean
        For Each row As DataRow In table.Rows
            If row.Field(Of T)(columnName) Is Nothing Then Return True
        Next
        Return False
    End Function

End Module
End Namespace
