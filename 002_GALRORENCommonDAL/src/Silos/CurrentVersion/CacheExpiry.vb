' Holds the hook that CurrentVersion Save calls after each save attempt.
Namespace Silos.CurrentVersion
Public Class CacheExpiry

#Region " Other "

	Public Shared Sub ExpireSaveRelatedCache()
	End Sub

#End Region 'Other

End Class
End Namespace
