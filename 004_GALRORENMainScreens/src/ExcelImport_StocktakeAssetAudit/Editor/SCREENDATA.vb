' Holds one shared cache item for the screen and reports whether it can still be used.
Namespace ExcelImport_StocktakeAssetAudit.Editor
    Module SCREENDATA
        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            Dim result As Boolean

            If CacheItem Is Nothing Then
                result = False
            ElseIf Not (Common.Helpers.APSV.DataLayer.StockTake.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                result = False
            Else
                result = True
            End If

            Return result
        End Function

    End Module
End Namespace
