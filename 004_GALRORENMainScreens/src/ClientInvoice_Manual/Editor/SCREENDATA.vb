' Holds the editor's cached data in module-level properties, which every editor instance shares.
' IsValid returns False when the main cache item is missing, gone or expired, and clears a stale
' item it finds.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace ClientInvoice_Manual.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property ClientIDComboBox_CACHEITEM As CacheItem
    Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If
        If Not APSV.DataLayer.ClientInvoice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        ' A missing client list is accepted here; only an existing but stale one fails.
        If ClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or ClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            ClientIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
