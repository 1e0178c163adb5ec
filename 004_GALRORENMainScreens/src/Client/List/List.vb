' Tracks whether cached data for a client list screen is still usable: one cache handle for the
' grid and one for the client-type filter. Each IsValid checks its handle against the data layer
' and its expiry time, and clears a stale handle so the caller knows to reload. SpawnParameters
' carries two flags, both False by default.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Input
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.CountryItem
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Main
Imports Telerik.WinControls.UI

Namespace Client.List

    Module Grid_DATA
        ''' <summary>
        ''' Module members are shared, so every caller in this namespace reads and replaces the same
        ''' handle.
        ''' </summary>
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then

                'No cache available
                Return False

            ElseIf Not DataLayer.Client_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then

                ' Expiry uses <=, so a handle that expires at exactly the current moment is
                ' already stale. Clearing it makes later calls fail at the first check until a new
                ' item is assigned.
                CacheItem = Nothing
                Return False

            Else

                Return True

            End If
        End Function
    End Module

    Module FILTER_PANEL_DATA

        Public Property ClientTypeID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean
            ' A client-type filter that is not masked relies on the cached data. A masked one
            ' passes without looking at the cache.
            If fields.ClientTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Masked Then

                If ClientTypeID_CACHEITEM Is Nothing Then

                    'No cache available
                    Return False

                ElseIf Not DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) Or ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ' As with the grid cache, the stale handle is dropped so the filter data is
                    ' fetched again.
                    ClientTypeID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            ' Reached when the filter is masked, or when its cache exists and has not expired.
            Return True

        End Function
    End Module

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
