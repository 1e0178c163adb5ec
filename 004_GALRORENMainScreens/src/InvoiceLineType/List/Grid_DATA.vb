Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace InvoiceLineType.List

''' <summary>
''' The grid's cached item. Written after the Grid_DATA modules of the other list screens.
''' </summary>
Module Grid_DATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' An expired or vanished cache item is cleared so the next load fetches it again; an expiry
    ''' equal to now counts as expired.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not APSV.DataLayer.InvoiceLineType_List.CacheExists(CacheItem.CacheItemID) Or
          CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module

End Namespace
