' Empties the FileRef_OrphanList, ReportFile and ReportFile_Pending cache lists after an
' active-flag save on a report file.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ReportFile_IsActive

	Public Class CacheExpiry

		Public Shared Sub ExpireSaveRelatedCache()
			APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
			APSV.DataLayer.ReportFile.CacheItemList.Clear()
			APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
