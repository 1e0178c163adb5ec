' Marks an SFTP folder entry as a file or folder; File is zero.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.SFTPHelper
Public Module Constants

  Public Enum FolderContentType
    File
    Folder
  End Enum

End Module
End Namespace
