Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Asset_Overview.List
    ''' <summary>
    ''' Follows Asset.List's Grid_DATA (Asset_Overview's own was not shipped).
    ''' Shares one cache item for the asset overview list across the whole process; Nothing means no usable
    ''' cached list.
    ''' </summary>
    Friend Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If (CacheItem Is Nothing) Then Return False

            ' An expiry equal to Date.Now counts as expired; Or evaluates both sides, so
            ' CacheExists always runs.
            If Not APSV.DataLayer.Asset_OverviewList.CacheExists(CacheItem.CacheItemID) Or
                    Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then

                CacheItem = Nothing

                Return False
            Else

                Return True
            End If
        End Function

    End Module
End Namespace
