' Keeps the cached lookup results behind the two filter comboboxes in module-wide state and
' decides whether they can still be used. IsValid checks each combobox's cache only when that
' combobox is editable. It also drops any cache that the data layer no longer holds or that has
' expired, so later checks see Nothing.
#Region " Imports "

Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV

Imports RalnoRo.WinForms.Core
Imports RalnoRo.WinForms.Security

#End Region

Namespace ClientPriceReview_FullList.List

	Friend Module FILTER_PANEL_DATA

#Region " Data "

		Private _ClientID_CACHEITEM As CacheItem	' This is the actual result from the SP Call and what the ClientIDFilterCombobox FILTER binds to
		Public Property ClientID_CACHEITEM() As CacheItem
			Get
				ClientID_CACHEITEM = _ClientID_CACHEITEM
			End Get
			Set
				_ClientID_CACHEITEM = Value
			End Set
		End Property

		Private _FilterClientPriceReviewStatusID_CACHEITEM As CacheItem	' This is the actual result from the SP Call and what the FilterClientPriceReviewStatusIDFilterCombobox FILTER binds to
		Public Property FilterClientPriceReviewStatusID_CACHEITEM() As CacheItem
			Get
				FilterClientPriceReviewStatusID_CACHEITEM = _FilterClientPriceReviewStatusID_CACHEITEM
			End Get
			Set
				_FilterClientPriceReviewStatusID_CACHEITEM = Value
			End Set
		End Property

#End Region

#Region " Functions "

		''' <summary>
		''' Returns False at the first editable filter whose cache is absent or stale. A filter
		''' whose permission is anything other than EnabledForEditing is skipped, so True can come
		''' back while its cache is still Nothing.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean

			If fields.ClientIDFilterCombobox.ControlPermissions.CurrentPermissionType = PermissionType.EnabledForEditing Then
				Select Case True
					Case ClientID_CACHEITEM Is Nothing
						Return False

					' An expiry equal to the current time already counts as stale. Clearing the
					' property here makes the next call fail on the Nothing case instead.
					Case Not DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now
						ClientID_CACHEITEM = Nothing
						Return False

				End Select
			End If

			If fields.FilterClientPriceReviewStatusIDFilterCombobox.ControlPermissions.CurrentPermissionType = PermissionType.EnabledForEditing Then
				Select Case True
					Case FilterClientPriceReviewStatusID_CACHEITEM Is Nothing
						Return False

					Case Not DataLayer.ClientPriceReviewStatus.CacheExists(FilterClientPriceReviewStatusID_CACHEITEM.CacheItemID) Or FilterClientPriceReviewStatusID_CACHEITEM.ExpiryDateTime <= Date.Now
						FilterClientPriceReviewStatusID_CACHEITEM = Nothing
						Return False

				End Select
			End If

			Return True
		End Function

#End Region

	End Module

End Namespace
