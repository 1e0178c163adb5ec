Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace AssetStorage_Report.Details
Friend Module AssetStorage_SummaryGrid_DATA
    ''' <summary>
    ''' Dataset-level CacheItem object pointing at and controlling the APSV 'AssetStorage_SummaryList' Cache for the Asset Storage Report Summary grid.
    ''' </summary>
    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Function that checks the Asset Storage Report Summary Grid data member CacheItem object to see if the asset 
    ''' storage summary list data it points at and references is valid.
    ''' If it is not, the function destroys the CacheItem object.
    ''' </summary>
    ''' <returns><b>Boolean</b> True if the CacheItem object is still viable, False if it had to be destroyed.</returns>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' This is the same rule as the main grid, checked against AssetStorage_SummaryList: a
        ' missing cache entry or an expiry at or before Date.Now invalidates the item.
        If Not Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            ' Once cleared, every later call returns False straight away until a new item is
            ' assigned.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function
End Module
End Namespace
