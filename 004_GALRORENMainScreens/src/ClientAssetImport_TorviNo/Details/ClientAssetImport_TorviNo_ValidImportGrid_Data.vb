Imports GALROREN.Common.Helpers

Namespace ClientAssetImport_TorviNo.Details
    ''' <summary>
    ''' Manages the DB data. THE USER CANNOT INTERACT DIRECTLY WITH THIS.
    ''' </summary>
    Friend Module ClientAssetImport_TorviNo_ValidImportGrid_DATA

        ''' <summary>
        ''' Our cache item
        ''' </summary>
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Checks if the cache is valid
        ''' </summary>
        Public Function IsValid() As Boolean
            ' Same rule as the screen cache, checked against the valid-import store: set, present,
            ' and expiring strictly after now.
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.ClientAssetImport_TorviNo_ValidImport.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the item makes later calls return False at the first check without
                ' querying the store again.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module
End Namespace
