' Outcome of an import or bulk copy, made of a success flag and an optional error message, and
' fixed once it is constructed.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Model
Public Structure FileImportResult


    Public ReadOnly Property IsSuccess As Boolean

    Public ReadOnly Property ErrorMessage As String

    Public Sub New(isSuccess As Boolean, Optional errorMessage As String = Nothing)

        _IsSuccess = isSuccess
        _ErrorMessage = errorMessage

    End Sub

End Structure
End Namespace
