' Module-level cache used by the editor: DataBinder stores the record and return-reason cache
' items here, and IsValid checks whether they can still be used. Because it is a module, there is
' one copy for the whole process, shared by every open editor of this screen.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace AssetPreCheckIn.Editor
    Friend Module SCREENDATA

        'When the entire form loads this is what gets populated from the GET AssetPreCheckIn stored proc:
        Public Property CacheItem As Framework.CacheItem

        'Specific to the return reason list:
        Public Property ReturnReasonIDComboBox_CACHEITEM As Framework.CacheItem

        ''' <summary>
        ''' Drops an item and returns False when its cache entry no longer exists or its expiry time
        ''' has been reached, so an expiry equal to the current time already counts as expired. A
        ''' missing record item makes the result False, but a missing return-reason item does not.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not APSV.DataLayer.AssetPreCheckIn.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    CacheItem = Nothing : Return False
                End If
            End If

            If ReturnReasonIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.ReturnReason.CacheExists(ReturnReasonIDComboBox_CACHEITEM.CacheItemID) Or ReturnReasonIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ReturnReasonIDComboBox_CACHEITEM = Nothing : Return False
                End If
            End If

            Return True
        End Function

    End Module
End Namespace
