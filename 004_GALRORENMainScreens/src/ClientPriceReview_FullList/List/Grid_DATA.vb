' Keeps the grid's cached result in module-wide state and reports whether it is still usable.
#Region " Imports "

Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV

Imports RalnoRo.WinForms.Core

#End Region

Namespace ClientPriceReview_FullList.List

	Friend Module Grid_DATA

#Region " Data "

		Private _CacheItem As CacheItem	' This is the actual result from the SP Call and what the GRID binds to
		Public Property CacheItem() As CacheItem
			Get
				CacheItem = _CacheItem
			End Get
			Set
				_CacheItem = Value
			End Set
		End Property

#End Region

#Region " Functions "

		''' <summary>
		''' Valid only when a cache item is set, the data layer still holds its ID and its expiry
		''' lies strictly after now. A stale item is cleared as a side effect.
		''' </summary>
		Public Function IsValid() As Boolean
			Select Case True

				Case CacheItem Is Nothing
					IsValid = False

				Case Not (DataLayer.ClientPriceReview_FullList.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= Date.Now
					CacheItem = Nothing
					IsValid = False

				Case Else
					IsValid = True

			End Select
		End Function

#End Region

	End Module

End Namespace
