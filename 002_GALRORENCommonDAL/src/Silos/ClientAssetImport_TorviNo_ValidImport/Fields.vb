' Column names of the valid-import result set as string constants, used for indexing DataTable
' columns without retyping the literals.
Namespace Silos.ClientAssetImport_TorviNo_ValidImport

'THIS CODE IS AUTO GENERATED

Public Module Fields
  Public ASSETTYPE As String = "ASSETTYPE"
  Public IMPORTID As String = "IMPORTID"
  Public ROWNO As String = "ROWNO"
  Public SERIALNUMBER As String = "SERIALNUMBER"
  Public ISADD As String = "ISADD"
  Public ISUPDATE As String = "ISUPDATE"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
