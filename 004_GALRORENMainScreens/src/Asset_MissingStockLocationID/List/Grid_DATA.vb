' Keeps the list grid's single cache item in module state shared across the application. IsValid
' returns False for a missing item. It also returns False for an item that is absent from the
' data-layer cache or whose expiry time is at or before now, clearing that item.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Enums

Namespace Asset_MissingStockLocationID.List

    Friend Module [Grid_DATA]

        Property [CacheItem] As GALROREN.Common.DAL.Framework.CacheItem

        Public Function [IsValid]() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            If (Not GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheExists([CacheItem].CacheItemID)) _
                    Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
