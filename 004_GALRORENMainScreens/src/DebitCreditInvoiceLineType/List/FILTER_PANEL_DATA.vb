Namespace DebitCreditInvoiceLineType.List
''' <summary>
''' The invoice type filter's cached list. Written after FailureCategory.List's FILTER_PANEL_DATA.
''' </summary>
Friend Module FILTER_PANEL_DATA

    Public Property InvoiceTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' Returns True only when a cached invoice type list is set, the data layer still holds it and
    ''' it has not expired.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        If InvoiceTypeID_CACHEITEM Is Nothing Then Return False

        ' An expiry equal to now counts as expired. The stale entry is dropped, so later checks
        ' also return False until the list is loaded again.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.InvoiceType.CacheExists(InvoiceTypeID_CACHEITEM.CacheItemID) _
        Or Date.Compare(InvoiceTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

            InvoiceTypeID_CACHEITEM = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
