' Empties the FileRef_OrphanList, ReportFile and ReportFile_Pending cache lists once the report
' file refresh procedure has run.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ReportFile_Refresh

	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()
			APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
			APSV.DataLayer.ReportFile.CacheItemList.Clear()
			APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
