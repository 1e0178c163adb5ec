' Keeps one shared cache handle for the asset check-in list grid data and reports whether it can
' still be used. IsValid returns True only if the handle is set, is still present in the
' AssetCheckIn_List cache and has an expiry later than now.
Imports GALROREN.Common.DAL.Base
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Services.Base
Imports Telerik.WinControls.UI
Imports RalnoRo.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Forms.Grid
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Validators
Imports GALROREN.Common.DAL.SQLServer.Utility

Namespace AssetCheckIn.List
	Module Grid_DATA
		Public Property CacheItem As CacheItem


		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			Else
				If Not APSV.DataLayer.AssetCheckIn_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
					' A stale handle is dropped, so later calls return False straight away until a
					' new handle is stored.
					CacheItem = Nothing
					Return False
				End If
			End If
			Return True
		End Function


	End Module
End Namespace
