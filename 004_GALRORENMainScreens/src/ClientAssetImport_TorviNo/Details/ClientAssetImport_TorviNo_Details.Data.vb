Imports GALROREN.Common.Helpers

Namespace ClientAssetImport_TorviNo.Details
    ''' <summary>
    ''' Manages the DB data. THE USER CANNOT INTERACT DIRECTLY WITH THIS.
    ''' </summary>
    Friend Module SCREENDATA

        ''' <summary>
        ''' Our cache item
        ''' </summary>
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Checks if the cache is valid
        ''' </summary>
        Public Function IsValid() As Boolean
            ' The cache counts only while it is set, still present in the data layer and expiring
            ' strictly after now. An expiry equal to now counts as expired.
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the item makes later calls return False at the first check without
                ' asking the data layer again.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module
End Namespace
