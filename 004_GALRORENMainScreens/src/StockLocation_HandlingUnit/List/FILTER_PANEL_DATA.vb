' Keeps cache handles for the data behind three filter combo boxes of the handling-unit list,
' shared by every caller because they live in a module. IsValid checks only the combos whose
' permission type is 1 and returns False at the first failure. A handle counts as failed when it
' is Nothing, is no longer in its cache or has expired. Absent or expired handles are also
' cleared, so a caller must load them again.
Imports GALROREN.Common.Helpers

Namespace StockLocation_HandlingUnit.List
Module FILTER_PANEL_DATA

    Public Property LocationID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ParentStockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid(ByVal fields As Fields) As Boolean
        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = 1 Then
            If LocationID_CACHEITEM Is Nothing Then Return False
            ' Because Or (not OrElse) is used, both tests always run. An expiry equal to the
            ' current time already counts as expired: expiry 10:00 checked at 10:00 fails.
            If (APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False) Or (LocationID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now) Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ParentStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = 1 Then
            If ParentStockLocationID_CACHEITEM Is Nothing Then Return False
            ' Same test as for the location combo, but against the stock-location list cache.
            If (APSV.DataLayer.StockLocation_StockLocationList.CacheExists(ParentStockLocationID_CACHEITEM.CacheItemID) = False) Or (ParentStockLocationID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now) Then
                ParentStockLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = 1 Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            If (APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False) Or (ConsignmentClientID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now) Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Reached only when every combo with permission type 1 passed, or when none has that
        ' permission type.
        Return True
    End Function

End Module
End Namespace
