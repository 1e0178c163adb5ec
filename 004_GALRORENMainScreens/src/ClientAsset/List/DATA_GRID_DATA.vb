' Keeps module-level cache handles for a client asset list's grid and filter panel and decides
' whether each handle can still be reused. Both IsValid functions reject a missing handle. They
' also reject and clear a handle whose cache entry the data layer no longer reports or whose
' expiry time is now or past. The filter panel checks a combo box's handle only when that combo
' box's current permission is Read. SpawnParameters starts with both spawn flags off.
Imports RalnoRo.Common.Interfaces
Imports RalnoRo.Common.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.ListRecords
Imports GALROREN.Common.DAL.MasterRecords

Namespace ClientAsset.List

    ''' <summary>
    ''' CacheItem is shared by every caller of this module, so clearing it in IsValid affects them
    ''' all.
    ''' </summary>
    Module Grid_DATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.ClientAsset.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the handle makes the next call return False at the first test without
                ' querying the cache.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module

    Module FILTER_PANEL_DATA

        Public Property ClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean

            Dim accessPermission As RalnoRo.WinForms.Security.PermissionType = fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType
            ' Any other permission skips this check, so a combo box without Read permission never
            ' makes the panel invalid.
            If accessPermission = RalnoRo.WinForms.Security.PermissionType.Read Then
                If ClientID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not APSV.DataLayer.Client_OwnerList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or Date.Compare(ClientID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            accessPermission = fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType
            If accessPermission = RalnoRo.WinForms.Security.PermissionType.Read Then
                If AssetTypeID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or Date.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every Read-permission combo box has a live, unexpired handle.
            Return True

        End Function

    End Module

    '-------------------------------------------------------------------------------------------------------

    Public Class SpawnParameters

        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Both flags stay False until a caller sets them.
        ''' </summary>
        Public Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
        End Sub

    End Class

End Namespace
