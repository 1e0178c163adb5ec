' Loads the stocktake named by the spawn parameters into the shared screen cache and copies its
' full name onto Fields; Configuration.Refresh then shows that name as the subtitle.
' RefreshControls runs on the first refresh and whenever IsDirty is set, but resets the fields
' only on the first pass.
Option Explicit On
Option Strict On
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Namespace ExcelImport_StocktakeAssetAudit.Editor
Public Class DataBinder
	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False
	Public Sub New(configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub
	Private Sub LoadScreenData()
		With _cfg.Fields
			' With no stocktake ID the cache is cleared; otherwise a failed lookup, or a result
			' that is not a single row, throws ScreenDataException, which Configuration.Refresh
			' turns into an abort.
			If .StocktakeID.HasValue Then
				Dim cacheItem = APSV.DataLayer.StockTake.Get(.StocktakeID)
				If Not cacheItem.Success Then
					Throw New ScreenDataException(cacheItem, False, False)
				End If
				If Not cacheItem.IsSingleRow Then
					Throw New ScreenDataException(cacheItem, True, False)
				End If
				SCREENDATA.CacheItem = cacheItem
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub

	Public Sub RefreshControls()
		With _cfg.Fields
			WFSV.IsSuppressEvents = True
			If _cfg.IsInitialised = False Then
				.StocktakeFullName = Nothing
				.StocktakeID = Nothing
				.ImportProgressTextBox.Value = Nothing
                ' Fields are reset and the ID reseeded from SpawnParameters only before
                ' initialisation, so a save that updates SpawnParameters reloads that stocktake.
                .StocktakeID = _cfg.SpawnParameters.StocktakeID
            End If
            LoadScreenData()
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Return
			End If

			' An empty ID leaves StocktakeFullName as Nothing, so the subtitle is blank in Add
			' mode.
			If .StocktakeID Is Nothing Then
			Else
				.StocktakeFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEFULLNAME, True)
			End If

			WFSV.IsSuppressEvents = False
			IsDirty = False
		End With
	End Sub

	Public Sub SetControlInitialValues()
    End Sub

	Public Function GetScreenSubTitle() As String
		Return _cfg.Fields.StocktakeFullName
	End Function

End Class
End Namespace
