Imports GALROREN.Common.DAL.Framework

Namespace ClientInvoice.Details
    Friend Module ClientInvoiceFileGrid_DATA

        ''' <summary>
        ''' Module-level, so one entry is shared by every caller in the project until it is replaced
        ''' or cleared.
        ''' </summary>
        Private _CacheItem As CacheItem

        Public Property CacheItem() As CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal aValue As CacheItem)
                _CacheItem = aValue
            End Set
        End Property


        ''' <summary>
        ''' True only when an entry is held, the data layer still reports its ID, and its expiry is
        ''' after now.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' An entry whose expiry equals the current time is treated as expired and dropped.
            If Not Common.Helpers.APSV.Datalayer.ClientInvoiceFile.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Once cleared, later calls stop at the null check without asking the data layer
                ' again.
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
