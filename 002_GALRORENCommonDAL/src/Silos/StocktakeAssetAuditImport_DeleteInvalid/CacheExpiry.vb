Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeAssetAuditImport_DeleteInvalid
Public Class CacheExpiry
	''' <summary>
	''' Clears every stocktake and asset-audit import cache this deletion can change. It is called
	''' from Finally in Execute, so it runs after both success and failure.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()

		'Clear any related caches - typically data which will have changed as a 
		'result of the change to data being done by this process.
		APSV.DataLayer.StockTake.CacheItemList.Clear
		APSV.DataLayer.Stocktake_List.CacheItemList.Clear
		APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
		APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
		APSV.DataLayer.StocktakeAssetAudit_InvalidImport.CacheItemList.Clear
		APSV.DataLayer.StocktakeAssetAudit_ValidImport.CacheItemList.Clear
	End Sub
End Class
End Namespace
