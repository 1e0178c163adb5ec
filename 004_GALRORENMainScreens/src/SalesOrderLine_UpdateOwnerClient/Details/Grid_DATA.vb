' Holds the single cache handle for the grid's data and reports whether it still points to a live,
' unexpired entry in the sales order line list cache.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_UpdateOwnerClient.Details

    Module Grid_DATA

#Region "Module Level Data"

#Region "Grid Data"

        Public Property CacheItem As CacheItem

#End Region

        Public Function IsValid() As Boolean

            ' A missing handle returns False without touching anything; only a handle that exists
            ' but is stale gets cleared below.
            If CacheItem Is Nothing Then
                Return False

            ElseIf Not APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheExists(CacheItem.CacheItemID) OrElse
                    CacheItem.ExpiryDateTime <= Date.Now Then

                CacheItem = Nothing
                Return False

            Else

                Return True

            End If

        End Function

#End Region

    End Module

End Namespace
