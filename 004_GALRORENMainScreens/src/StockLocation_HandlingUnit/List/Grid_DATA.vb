' Tracks one shared cache handle for the handling-unit list grid and says whether it can still be
' used, clearing it once it is absent or expired.
Imports Telerik.WinControls.UI
Imports Telerik.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.WinForms.Common
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Main.Security
Imports GALROREN.Common

Namespace StockLocation_HandlingUnit.List
Module Grid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' An expiry equal to now already fails, and Or evaluates both tests.
        If (APSV.DataLayer.StockLocation_HandlingUnitList.CacheExists(CacheItem.CacheItemID) = False) Or (CacheItem.ExpiryDateTime <= System.DateTime.Now) Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace
