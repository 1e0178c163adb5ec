' Clears the cache collections of the silos whose results this delete process can change, so their
' next Get reads fresh data from the database.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports System.Linq.Dynamic.Core
Imports System.Collections.Concurrent

Namespace Silos.ForeignAssetActionImport_DeleteInvalid
    Public Class CacheExpiry

		''' <summary>
		''' Expires any cache objects that could be affected by this sp.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' Nine silos are emptied through APSV.DataLayer; a silo that depends on this process
			' but is not listed here keeps serving its cached rows until they expire.
			APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
			APSV.DataLayer.ForeignAssetAction_InvalidImport.CacheItemList.Clear()
			APSV.DataLayer.ForeignAssetAction_ValidImport.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
		End Sub

	End Class
End Namespace
