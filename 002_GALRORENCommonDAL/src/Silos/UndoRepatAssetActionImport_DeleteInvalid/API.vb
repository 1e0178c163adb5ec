' Keeps the credentials that Execute uses to open its connection, plus a cache list and a lookup
' that is True only when exactly one listed item has the given ID.
Imports System.Collections.Concurrent

Namespace Silos.UndoRepatAssetActionImport_DeleteInvalid
	Partial Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region " Cache "

		Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "UndoRepatAssetActionImport_DeleteInvalid"
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

	End Class
End Namespace
