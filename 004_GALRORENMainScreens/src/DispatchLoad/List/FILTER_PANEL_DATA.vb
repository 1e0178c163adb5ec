' Decides whether the cached lookup lists behind three filter combo boxes can still be used. A
' combo is checked only when its current permission is Read. A checked combo passes only if it has
' a stored cache item whose ID still exists in the matching data-layer cache and which has not
' expired. IsValid returns False at the first combo that fails and True only when every checked
' combo passes.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.Enums

Namespace DispatchLoad.List

    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Module-level, so each item is shared by every caller of IsValid. Nothing means there is
        ''' no usable cache for that list.
        ''' </summary>
        Public Property FilterDispatchLoadStatusID_CACHEITEM As CacheItem
        Public Property LoadTypeID_CACHEITEM As CacheItem
        Public Property HaulierID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' Combos with any other permission type skip their cache check entirely, so they
            ' cannot make IsValid fail.
            If fields.FilterDispatchLoadStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                'DispatchLoadStatus_List'
                If FilterDispatchLoadStatusID_CACHEITEM Is Nothing Then Return False

                ' Because the test is <=, an item whose expiry equals the current time already
                ' counts as expired.
                If Not DataLayer.DispatchLoadStatus.CacheExists(FilterDispatchLoadStatusID_CACHEITEM.CacheItemID) Or FilterDispatchLoadStatusID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
                    ' Clearing the stale item makes later calls fail at the Nothing check until a
                    ' fresh item is stored.
                    FilterDispatchLoadStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.LoadTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                'LoadType_List'
                If LoadTypeID_CACHEITEM Is Nothing Then Return False

                If Not DataLayer.LoadType.CacheExists(LoadTypeID_CACHEITEM.CacheItemID) Or LoadTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
                    LoadTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.HaulierIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                'Haulier_List'
                If HaulierID_CACHEITEM Is Nothing Then Return False

                If Not DataLayer.Haulier.CacheExists(HaulierID_CACHEITEM.CacheItemID) Or HaulierID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
                    HaulierID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

End Namespace
