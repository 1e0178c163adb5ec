' Two modules hold cache-entry handles for a list screen's grid and its filter panel, and each
' module's IsValid reports whether those entries can still be used. Grid_DATA requires its main
' CacheItem and checks the related lookup entries only if they are set. FILTER_PANEL_DATA requires
' a lookup entry only when its combo box permission is View. An entry that the data layer no
' longer reports as existing, or whose expiry has passed, is set to Nothing before False is
' returned, so the next call sees it as missing.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers

Namespace AssetModel.List
Module Grid_DATA
    ''' <summary>
    ''' The main grid cache entry; Nothing here makes IsValid return False straight away.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property AssetTypeID_CACHEITEM As CacheItem

    Public Property SmartMeterGroupID_CACHEITEM As CacheItem
    Public Property HazardGroupID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when the main entry is live and every related entry that is set is also
    ''' live. The first stale entry found is cleared and ends the check, so entries after it are not
    ''' examined on that call.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or evaluates both operands, so ExpiryDateTime is read even when CacheExists is False. An
        ' expiry equal to Date.Now counts as expired.
        If Not APSV.DataLayer.AssetModel.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing

            Return False
        End If

        ' Related entries are optional here: Nothing passes, unlike in FILTER_PANEL_DATA under
        ' View permission.
        If AssetTypeID_CACHEITEM IsNot Nothing Then

            If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing

                Return False
            End If

        End If

        If SmartMeterGroupID_CACHEITEM IsNot Nothing Then

            If Not APSV.DataLayer.SmartMeterGroup.CacheExists(SmartMeterGroupID_CACHEITEM.CacheItemID) Or SmartMeterGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SmartMeterGroupID_CACHEITEM = Nothing

                Return False
            End If

        End If
        If HazardGroupID_CACHEITEM IsNot Nothing Then

            If Not APSV.DataLayer.HazardGroup.CacheExists(HazardGroupID_CACHEITEM.CacheItemID) Or HazardGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                HazardGroupID_CACHEITEM = Nothing

                Return False
            End If

        End If
        Return True
    End Function
End Module
Module FILTER_PANEL_DATA

    Public Property AssetTypeID_CACHEITEM As CacheItem
    Public Property SmartMeterGroupID_CACHEITEM As CacheItem
    Public Property HazardGroupID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Only combo boxes whose current permission type is View need a cached lookup. For any other
    ''' permission type the entry is skipped, even if it is stale.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View Then
            ' A missing entry fails without clearing anything, since there is nothing to clear.
            If AssetTypeID_CACHEITEM Is Nothing Then
                Return False
            End If

            If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing

                Return False
            End If
        End If
        If fields.SmartMeterGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View Then

            If SmartMeterGroupID_CACHEITEM Is Nothing Then
                Return False
            End If

            If Not APSV.DataLayer.SmartMeterGroup.CacheExists(SmartMeterGroupID_CACHEITEM.CacheItemID) Or SmartMeterGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SmartMeterGroupID_CACHEITEM = Nothing

                Return False
            End If
        End If
        If fields.HazardGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View Then


            If HazardGroupID_CACHEITEM Is Nothing Then
                Return False
            End If

            If Not APSV.DataLayer.HazardGroup.CacheExists(HazardGroupID_CACHEITEM.CacheItemID) Or HazardGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                HazardGroupID_CACHEITEM = Nothing

                Return False
            End If
        End If
        Return True
    End Function

End Module

End Namespace
