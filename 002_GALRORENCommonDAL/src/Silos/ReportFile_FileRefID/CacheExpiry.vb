' Clears the cached item lists of the FileRef_OrphanList, ReportFile and ReportFile_Pending data
' layers after a report file save.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ReportFile_FileRefID

	Public Class CacheExpiry


		Public Shared Sub ExpireSaveRelatedCache()
			APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
			APSV.DataLayer.ReportFile.CacheItemList.Clear()
			APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
