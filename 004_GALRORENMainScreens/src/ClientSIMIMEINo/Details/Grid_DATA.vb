' Keeps module-level cache items for a client SIM/IMEI grid and its client filter. Each IsValid
' reports whether its stored item is still usable, clearing it to Nothing when stale so callers
' must reload it. SpawnParameters carries an optional ClientID that flags a spawn value.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientSIMIMEINo.Details
Module Grid_DATA

    Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An item is stale if its cache entry no longer exists or its expiry is at or before now;
        ' an expiry equal to Date.Now counts as expired.
        If Not Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module

Module FILTER_PANEL_DATA

    Property ClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Function IsValid(fields As Fields) As Boolean

        ' The cache is checked only with Select permission; any other permission returns True.
        If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            If ClientID_CACHEITEM Is Nothing Then Return False

            If Not Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) _
                Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module

Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Dim _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' Setting Nothing leaves both flags as they were.
            If value.HasValue Then
                HasSpawnCallValue = True
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
