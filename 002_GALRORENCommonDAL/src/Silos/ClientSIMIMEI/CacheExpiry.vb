' Empties the ClientSIMIMEI read cache after a delete, so the next Get queries the database again.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.ServiceAdapters

Namespace Silos.ClientSIMIMEI
' ClientSIMIMEI_cache class
Public Class CacheExpiry

#Region "Expire"

	Public Shared Sub ExpireDeleteRelatedCache()
		APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
	End Sub

#End Region

End Class
End Namespace
