''' <summary>
''' Base of AppDBService (AppDBService.vb inherits it). It holds nothing of its own: every member
''' the data layer offers is declared in the AppDBService parts.
''' </summary>
Public MustInherit Class AppDBServiceBase

End Class
