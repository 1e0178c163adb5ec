' Holds shared cache references for a list screen and its filter panel, and decides whether each
' one can still be reused. Each IsValid asks the data layer whether the cached item still exists
' and whether its expiry is later than now. A failing reference is cleared, so later checks return
' False without querying again. SpawnParameters carries two flags, both False unless set.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces
Namespace SalesOrderLine_CheckInChange.List

    Module Grid_DATA
        Public Property CacheItem As DAL.Framework.CacheItem 'GALROREN.Common.DAL.Framework.CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            ' And, not AndAlso, evaluates both sides, so CacheExists is queried even when the item
            ' has already expired.
            If Not (GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheExists(CacheItem.CacheItemID) And CacheItem.ExpiryDateTime > Date.Now) Then
                ' Clearing the property makes the next call return False at the Nothing check.
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
    Module FILTER_PANEL_DATA
        Public Property ConsignmentClientID_CACHEITEM As DAL.Framework.CacheItem
        ''' <summary>
        ''' fields supplies the combo box whose permission decides whether the cache check runs at
        ''' all.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' The cache is checked unless this combo box's permission is Remove. A Remove
            ' permission returns True without checking ConsignmentClientID_CACHEITEM.
            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Remove Then
                If IsNothing(ConsignmentClientID_CACHEITEM) Then
                    Return False
                End If
                If Not (GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) And ConsignmentClientID_CACHEITEM.ExpiryDateTime > Date.Now) Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            Return True
        End Function
    End Module

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class


End Namespace
