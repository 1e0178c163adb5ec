' Checks the cache entry behind the item stock location filter combo box. The check runs only when
' that control's permission is ReadOnly; any other permission returns True. A missing, evicted or
' expired entry returns False.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace StockLocation_HandlingUnit.Details
Module TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE_FILTER_DATA
       Public Property ItemStockLocationID_CACHEITEM As Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean
            If CType(fields.StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If ItemStockLocationID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not APSV.DataLayer.StockLocation_StockCageSimpleList.CacheExists(ItemStockLocationID_CACHEITEM.CacheItemID) Or Date.Compare(ItemStockLocationID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ' Clearing the field makes later calls fail at the Nothing check until a new
                    ' item is assigned.
                    ItemStockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

End Module
End Namespace
