' Execute calls this in its Finally, so after every run, whether it succeeds or fails, four other
' silos' cache lists on the shared DataLayer are emptied.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.UndoRepatAssetActionImport_DeleteInvalid
	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()
			With Global.GALROREN.Common.Helpers.APSV.DataLayer
				.Client_ImportCount.CacheItemList.Clear()
				.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
				.UndoRepatAssetAction_InvalidImport.CacheItemList.Clear()
				.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
			End With
		End Sub

	End Class
End Namespace
