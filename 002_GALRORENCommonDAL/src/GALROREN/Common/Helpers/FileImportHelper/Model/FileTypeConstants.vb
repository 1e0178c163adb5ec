' Dialog filter strings, each a description and a wildcard pattern joined by a pipe.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Model
Public Module FileTypeConstants

    Public Const EXTENSION_LIST_EXCEL As String = "Excel Workbook (*.xlsx)|*.xlsx"
    Public Const EXTENSION_LIST_CSV As String = "CSV Document (*.csv)|*.csv"

End Module
End Namespace
