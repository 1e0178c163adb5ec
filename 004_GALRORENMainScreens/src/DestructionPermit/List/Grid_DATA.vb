' Keeps the list screen's cache handle in module-wide state and checks that it is still usable.
' IsValid clears the handle once the data layer no longer has that cache or its expiry time has
' passed.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace DestructionPermit.List
Module Grid_DATA

    Public Property CacheItem As CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not APSV.DataLayer.DestructionPermit.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
