' Result that a saveRow callback returns for one row. By default it is a success with no message,
' and a failure stops the Excel import at that row.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Model
Public Structure SaveRowResult

    Public ReadOnly Property ErrorMessage As String
    Public ReadOnly Property IsSuccess As Boolean


    Public Sub New(Optional errorMessage As String = Nothing, Optional isSuccess As Boolean = True)
        _ErrorMessage = errorMessage
        _IsSuccess = isSuccess
    End Sub


End Structure
End Namespace
