Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace AssetStorage_Report.Details
Friend Module AssetStorageGrid_DATA
    ''' <summary>
    ''' Dataset-level CacheItem object pointing at and controlling the APSV 'AssetStorage_List' Cache for the Asset Storage Report grid.
    ''' </summary>
    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Function that checks the Asset Storage Report Grid data member CacheItem object to see if the asset 
    ''' storage list data it points at and references is valid.
    ''' If it is not, the function destroys the CacheItem object.
    ''' </summary>
    ''' <returns><b>Boolean</b> True if the CacheItem object is still viable, False if it had to be destroyed.</returns>
    Public Function IsValid() As Boolean
        ' With no item there is nothing to clear, so False is returned and the property stays
        ' Nothing.
        If CacheItem Is Nothing Then Return False
        ' Or does not short-circuit, so both tests always run; an expiry equal to Date.Now already
        ' counts as expired.
        If Not Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function
End Module
End Namespace
