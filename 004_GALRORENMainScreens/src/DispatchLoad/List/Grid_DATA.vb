' Reports whether the grid's cached dispatch-load list can be reused. It fails when no item is
' held, when its ID has left the data-layer cache, or when it has expired.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.Enums

Namespace DispatchLoad.List

    Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            'check if cached some other way e.g. Manual fetch and checks
            If Not DataLayer.DispatchLoad_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= System.DateTime.Now Then
                ' Dropping the stale item makes later checks fail fast.
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
