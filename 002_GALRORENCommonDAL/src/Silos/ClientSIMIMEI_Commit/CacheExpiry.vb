' Empties the ClientSIMIMEI read cache after the commit procedure runs, so the next Get queries
' the database again.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.ServiceAdapters

Namespace Silos.ClientSIMIMEI_Commit
' ClientSIMIMEI_Commit_cache class
Public Class CacheExpiry

#Region "Expire"

	Public Shared Sub ExpireProcessRelatedCache()
		APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
	End Sub

#End Region

End Class
End Namespace
