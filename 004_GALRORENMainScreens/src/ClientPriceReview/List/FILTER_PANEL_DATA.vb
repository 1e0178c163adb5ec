' Keeps a module-wide handle to the cached client list behind the client filter and decides
' whether that handle can still be used. A stale handle is dropped so the caller knows to rebuild
' it.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Screens.Shared
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Namespace ClientPriceReview.List
	Friend Module FILTER_PANEL_DATA

#Region "ClientID Filter"
		Public Property ClientID_CACHEITEM As CacheItem 'Nothing is default value

		Public Function IsValid(fields As Fields) As Boolean

			' Only an Unrestricted permission on the client combo needs a live cache; any other
			' permission level skips these checks and reports valid.
			If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Unrestricted Then
				If ClientID_CACHEITEM Is Nothing Then
					Return False
				ElseIf APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) = False Or ClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					'Cache has expired
					ClientID_CACHEITEM = Nothing
					' The handle has already been cleared, so the next call also returns False
					' until a new cache item is assigned.
					Return False
				End If
			End If

			Return True

		End Function
#End Region

	End Module
End Namespace
