' Caps header-row attempts for an import at two.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Model
Public Module ImportConstants
  Public Const HEADER_ROW_MAX_ATTEMPT As Integer = 2
End Module
End Namespace
