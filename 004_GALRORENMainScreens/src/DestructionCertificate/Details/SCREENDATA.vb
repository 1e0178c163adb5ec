Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace DestructionCertificate.Details
''' <summary>
''' The certificate row the screen shows. This file was missing from the screen; it is written
''' from its callers (Configuration, DataBinder) and follows Client.Details.SCREENDATA.
''' </summary>
Module SCREENDATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' True only when CacheItem is set and still current; a stale item is cleared.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not APSV.DataLayer.DestructionCertificate.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
