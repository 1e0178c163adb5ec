' Holds one cache item per filter combo box on the stocktake list's filter panel and checks
' whether those cached lookups can still be used. IsValid checks the location, stocktake type,
' consignment client and stocktake status filters in that order. Each filter follows the same
' pattern, each against its own data-layer cache. The first failure clears that item and returns
' False at once, so the later filters are not checked on that call.
Namespace Stocktake.List

    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Module members are shared, so these items persist across calls and forms; Nothing means
        ''' no usable cached data for that filter.
        ''' </summary>
        Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property StocktakeTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property StocktakeStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' A NotSet permission skips this filter's check, so its cache item may be Nothing or
            ' stale without failing validation.
            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NotSet Then

                'ok permitted so move along

            Else 'from any other permission type

                If LocationID_CACHEITEM Is Nothing Then Return False

                ' An item must both still exist in the data-layer cache and be unexpired; expiry
                ' equal to DateTime.Now already counts as expired.
                If (GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False) OrElse
                   (LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

                    ' Clearing the stale item means later calls fail at the Nothing check until a
                    ' fresh item is assigned.
                    LocationID_CACHEITEM = Nothing

                    Return False

                End If

            End If
            '13 Jan 2023
            If fields.StocktakeTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NotSet Then

                'ok permitted so move along

            Else 'from any other permission type

                If StocktakeTypeID_CACHEITEM Is Nothing Then Return False

                If (GALROREN.Common.Helpers.APSV.DataLayer.StocktakeType.CacheExists(StocktakeTypeID_CACHEITEM.CacheItemID) = False) OrElse
                   (StocktakeTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

                    StocktakeTypeID_CACHEITEM = Nothing

                    Return False

                End If

            End If
            '13 Jan 2023

            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NotSet Then

                'ok permitted so move along

            Else 'from any other permission type

                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False

                If (GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False) OrElse
                   (ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

                    ConsignmentClientID_CACHEITEM = Nothing

                    Return False

                End If

            End If

            '13 Jan 2023
            If fields.StocktakeStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NotSet Then

                'ok permitted so move along

            Else 'from any other permission type

                If StocktakeStatusID_CACHEITEM Is Nothing Then Return False

                If (GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStatus.CacheExists(StocktakeStatusID_CACHEITEM.CacheItemID) = False) OrElse
                   (StocktakeStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

                    StocktakeStatusID_CACHEITEM = Nothing

                    Return False

                End If

            End If

            ' Reached only when each filter was either skipped for NotSet permission or passed
            ' both cache checks.
            Return True

        End Function

    End Module

End Namespace
