' Names of extra import columns that hold each row's number, error message and validity flag.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Model
Public Module ImportColumnConstants
    Public Const ROW_NO As String = "RowNo"
    Public Const ROW_ERROR_MESSAGE As String = "ErrorMessage"
    Public Const ROW_ISVALID As String = "IsValid"
End Module
End Namespace
