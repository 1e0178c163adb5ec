' Keeps a shared cache item for the location filter combo box and decides whether that item can
' still be reused. The property lives in a module, so every caller shares one value, and IsValid
' clears it when it is no longer usable.
Imports RalnoRo.WinForms.Extensions
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Strings
Imports RalnoRo.WinForms.Security

Namespace StockLocation_StockLocation.List
    Module FILTER_PANEL_DATA

        Public Property LocationID_CACHEITEM As CacheItem
    
        ''' <summary>
        ''' Returns False only when the combo box permission is Permitted and the cached item is
        ''' missing, no longer in the location data layer cache, or at or past its expiry. Any other
        ''' permission state returns True, even with no cached item.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' Check the current permissions status is permitted and if the cache item is still valid or not
            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Permitted AndAlso
                                                           (LocationID_CACHEITEM Is Nothing OrElse
                                                            APSV.DataLayer.Location.CacheExists(
                                                                LocationID_CACHEITEM.CacheItemID) = False OrElse
                                                            LocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' After this is cleared, later calls fail at the Is Nothing test without querying
                ' the data layer again.
                LocationID_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
