' Holds the cached service contract data for the import dialog and decides whether it is still
' usable.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace ExcelImport_ServiceContractItem.Editor
Friend Module SCREENDATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Function IsValid() As Boolean

        'Call CacheItem method to check whether the underlying data is valid
        If CacheItem Is Nothing OrElse (Not APSV.DataLayer.ServiceContract.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            ' Clearing the cache makes the next load fetch it again.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

End Module
End Namespace
