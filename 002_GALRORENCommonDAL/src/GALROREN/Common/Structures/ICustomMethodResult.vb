' Read-only contract for an operation's outcome: a success flag and an error flag, a technical
' message and a user-facing message, and flags telling which kind of data or validation problem
' occurred.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Structures
Public Interface ICustomMethodResult

    ReadOnly Property Message As String
    ReadOnly Property UserMessage As String
    ReadOnly Property Success As Boolean
    ReadOnly Property HasError As Boolean
    ReadOnly Property HasMessage As Boolean
    ReadOnly Property IsSingleRowDataError As Boolean
    ReadOnly Property IsEmptyDataError As Boolean
    ReadOnly Property IsScreenDataException As Boolean
    ReadOnly Property IsValidation As Boolean

End Interface
End Namespace
