' Holds the cache item for the summary grid's data and checks that it still exists in the
' data-layer cache and has not expired.
Imports RalnoRo.WinForms.Controls.Interfaces.Columns

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Utility

Namespace ClientAsset_Summary.List
    Friend Module Grid_DATA
#Region " Properties "
        Public Property CacheItem() As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean '// Ensure the CacheItem exists and is still valid.
            If CacheItem Is Nothing Then Return False
            ' An item whose expiry equals Date.Now is treated as expired. A failed check clears
            ' the property, so later calls fail fast.
            If APSV.DataLayer.ClientAsset_SummaryList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
#End Region
    End Module
End Namespace
