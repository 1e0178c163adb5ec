' Holds column-name strings for reading rows of this silo's cached data table.
Namespace Silos.DBUser_ForcedLogOut

Public Module Fields
  
  Public DBUSERID As String = "DBUSERID"
  Public FORCEDLOGOUTDATETIME As String = "FORCEDLOGOUTDATETIME"
  Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
  Public LOGOUTNOTES As String = "LOGOUTNOTES"
  
End Module
End Namespace
