Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Namespace ClientInvoiceQuery.Details
Friend Module ClientInvoiceQueryFileGrid_DATA
#Region " Public Properties "

    Public Property CacheItem As CacheItem

#End Region

    Public Function IsValid() As Boolean

        ' If we do not have a cache item then
        ' return false - so that the screen will
        ' pick up the latest copy of the 'graph'
        ' though, if the screen keeps calling Me.IsValid into infinity
        ' then we need a mechanism to avoid an infinite loop - if that
        ' case arises in the future

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Both checks always run because Or does not short-circuit; an item expiring exactly now
        ' is treated as expired.
        If Not DataLayer.ClientInvoiceQueryFile.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' Once cleared, later calls return False without querying the file cache.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function
End Module
End Namespace
