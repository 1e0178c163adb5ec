Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Namespace ClientInvoiceQuery.Details
Module SCREENDATA

#Region " Public Properties "

    Public Property CacheItem As CacheItem

#End Region

#Region " Public Functions "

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

        ' Or does not short-circuit, so CacheExists runs even for expired items; an expiry equal
        ' to the current time already counts as expired.
        If Not DataLayer.ClientInvoiceQuery.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' Once cleared, later calls stop at the null check.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

#End Region
End Module
End Namespace
