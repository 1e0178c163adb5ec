' Holds the UPDATESCRIPT column name as a single public string field that code can reassign.
Namespace Silos.RemoteServer_UpdateScript
Public Module Fields
  Public UPDATESCRIPT As String = "UPDATESCRIPT"
End Module
End Namespace
