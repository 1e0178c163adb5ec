' Empties the cache lists of three other silos held on the shared data layer. The processing calc
' Execute calls it after each run.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_OperativeProcessingCalc
	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()

			Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
