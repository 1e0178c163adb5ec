' Column names of the invalid-import result set, kept as string constants for reading DataTable
' columns without literal strings.
Namespace Silos.ClientAssetImport_TorviNo_InvalidImport

'THIS CODE IS AUTO GENERATED

Public Module Fields
  Public ASSETTYPE As String = "ASSETTYPE"
  Public ERRORMESSAGE As String = "ERRORMESSAGE"
  Public IMPORTID As String = "IMPORTID"
  Public ROWNO As String = "ROWNO"
  Public SERIALNUMBER As String = "SERIALNUMBER"
  Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
End Module
End Namespace
