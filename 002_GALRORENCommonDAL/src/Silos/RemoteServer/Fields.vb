' Gives the column names of remote-server rows as public string fields that code can reassign.
' CacheItem.ApplyLinq uses REMOTESERVERID and SERVERTYPEID to read row values.
Namespace Silos.RemoteServer
Public Module Fields
  Public ADMINNAME As String = "ADMINNAME"
  Public DISPLAYNAME As String = "DISPLAYNAME"
  Public EMAILSIGNATURE As String = "EMAILSIGNATURE"
  Public ISAUTODELETE As String = "ISAUTODELETE"
  Public ISSECURE As String = "ISSECURE"
  Public LOGINPASSWORD As String = "LOGINPASSWORD"
  Public PORT As String = "PORT"
  ''' <summary>
  ''' ApplyLinq reads this column as Integer?, so DBNull becomes Nothing and never equals a given
  ''' key.
  ''' </summary>
  Public REMOTESERVERID As String = "REMOTESERVERID"
  Public ROOTFOLDER As String = "ROOTFOLDER"
  Public SERVERNAME As String = "SERVERNAME"
  Public SERVERTYPEID As String = "SERVERTYPEID"
  Public SERVERTYPENAME As String = "SERVERTYPENAME"
  Public UNCFOLDER As String = "UNCFOLDER"
  Public USERNAME As String = "USERNAME"
  Public ISSYSTEM As String = "ISSYSTEM"
  Public CLIENTID As String = "CLIENTID"
  Public TENANTID As String = "TENANTID"
End Module
End Namespace
