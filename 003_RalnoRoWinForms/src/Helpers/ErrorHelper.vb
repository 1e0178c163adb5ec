' Rewrites the runtime's "Nullable object must have a value" message into plainer wording. Null
' input returns Nothing.
Namespace Helpers
Public Module ErrorHelper

  Public Function FormatError(errorMessage As String) As String
    Return errorMessage?.Replace("Nullable object must have a value.", "Data type mismatch, a nullable value cannot be used for a non-nullable data type")
  End Function

End Module
End Namespace
