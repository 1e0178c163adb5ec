Namespace DebitCreditInvoiceLineType.List
''' <summary>
''' The grid's cached rows. Written after FailureCategory.List's Grid_DATA.
''' </summary>
Friend Module Grid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Expiry equal to now counts as expired; the stale entry is dropped.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheExists(CacheItem.CacheItemID) _
        Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then

            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
