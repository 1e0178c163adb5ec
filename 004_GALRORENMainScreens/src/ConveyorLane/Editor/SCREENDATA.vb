Option Explicit On
Option Infer Off
Option Strict On

Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Namespace ConveyorLane.Editor
''' <summary>
''' Module members are shared, so one CacheItem serves every caller.
''' </summary>
Module SCREENDATA
	Public Property CacheItem As CacheItem = Nothing
	
	Public Function IsValid() As Boolean
		
		'Cache Item is not set
		If CacheItem Is Nothing Then Return False
		'Cache Item does not exist or has expired
		If Not APSV.DataLayer.ConveyorLane.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			' Clearing it makes later calls fail at the first check. An expiry equal to now counts
			' as expired.
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function
	
End Module
End Namespace
