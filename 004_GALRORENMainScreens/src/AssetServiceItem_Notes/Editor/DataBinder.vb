' Loads one asset service item from the data layer into the shared SCREENDATA cache, then copies
' its full name and notes into Fields. Control events stay suppressed while the values change.
Imports RalnoRo.WinForms.Controls.Maskers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace AssetServiceItem_Notes.Editor

	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' With no ID, the cache is cleared instead of fetched. A failed fetch, or a result that is
		''' not exactly one row, throws ScreenDataException with different flags, and the caller's
		''' error handling turns that into an abort.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .AssetServiceItemID.HasValue Then
					Dim screenDataCache As Common.DAL.Framework.CacheItem = APSV.DataLayer.AssetServiceItem.Get(.AssetServiceItemID)
					If Not screenDataCache.Success Then Throw New Common.Structures.ScreenDataException(screenDataCache, False, False)
					If Not screenDataCache.IsSingleRow Then Throw New Common.Structures.ScreenDataException(screenDataCache, True, False)
					SCREENDATA.CacheItem = screenDataCache
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True
				' On the first pass the fields are cleared and the ID is taken from the spawn
				' parameters. Later refreshes keep the current ID.
				If Not _cfg.IsInitialised Then
					.AssetServiceItemFullName = Nothing
					.AssetServiceItemID = Nothing
					.NotesTextBox.Value = Nothing
					.AssetServiceItemID = _cfg.SpawnParameters.AssetServiceItemID
				End If
				Try
					LoadScreenData()
				Catch
					' Events are switched back on before rethrowing, so a failed load does not
					' leave suppression on.
					WFSV.IsSuppressEvents = False
					Throw
				End Try
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If
				If .AssetServiceItemID.HasValue Then .AssetServiceItemFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.AssetServiceItem.Fields.ASSETSERVICEITEMFULLNAME, True)
				If .AssetServiceItemID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.AssetServiceItem.Fields.NOTES, True)
				WFSV.IsSuppressEvents = False
				' IsDirty is cleared once the controls match the loaded record.
				Me.IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.AssetServiceItemFullName
		End Function

	End Class
End Namespace
