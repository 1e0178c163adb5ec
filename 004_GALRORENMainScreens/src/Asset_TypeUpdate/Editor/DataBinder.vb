' Loads the asset being edited and the list of asset types into the dialog's fields and controls,
' and saves the chosen new type. RefreshControls is the load path called from
' Configuration.Refresh, and it fills the SCREENDATA cache items that IsValid later checks.
' Main_Save sends AssetID and the combo's selected value to the data layer.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Silos.Asset_Editor
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Asset_TypeUpdate.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False


		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' Throws ScreenDataException when the fetch fails or returns anything other than one row.
		''' With no AssetID, the cache item is cleared instead.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .AssetID IsNot Nothing Then
					Dim result = APSV.DataLayer.Asset_Editor.Get(.AssetID)
					If Not result.Success Then Throw New Common.Structures.ScreenDataException(result, False, False)
					If Not result.IsSingleRow Then Throw New Common.Structures.ScreenDataException(result, True, False)
					CacheItem = result
				Else
					CacheItem = Nothing
				End If
			End With
		End Sub


		Public Sub RefreshControls()

			With _cfg.Fields
				WFSV.IsSuppressEvents = True
				' The Finally clears event suppression even when a ScreenDataException escapes to
				' Configuration.Refresh, so a failed load does not leave events switched off.
				Try
				' On first load every value is cleared before AssetID is taken from the spawn
				' parameters; later refreshes keep the current AssetID.
				If Not _cfg.IsInitialised Then
					.AssetID = Nothing
					.AssetSerialNo = Nothing
					.AssetTypeNameTextBox.Value = Nothing
					.NewAssetTypeIDComboBox.SelectedValue = Nothing
					.NewAssetTypeName = Nothing

					.AssetID = _cfg.SpawnParameters.AssetID
				End If

				LoadScreenData()
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Both reads rely on LoadScreenData having set CacheItem, which happens only when
				' AssetID is present.
				If .AssetID IsNot Nothing Then .AssetSerialNo = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Asset_Editor.Fields.ASSETSERIALNO, True)
				If .AssetID IsNot Nothing Then .AssetTypeNameTextBox.Value = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Asset_Editor.Fields.ASSETTYPENAME, True)


				NewAssetTypeIDComboBox_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
				If Not NewAssetTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(NewAssetTypeIDComboBox_CACHEITEM, False, False)
				.NewAssetTypeIDComboBox.Initialize(NewAssetTypeIDComboBox_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)
				' With no asset loaded, the name of the selected type is looked up through a
				' separate AssetType fetch.
				If .AssetID Is Nothing AndAlso Not .NewAssetTypeIDComboBox.SelectedValue Is Nothing Then .NewAssetTypeName = DirectCast(APSV.DataLayer.AssetType.Get(.NewAssetTypeIDComboBox.SelectedValue), GALROREN.Common.DAL.Framework.CacheItem).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetType.Fields.ASSETTYPENAME, True)
				WFSV.IsSuppressEvents = False
				IsDirty = False
				Finally
					WFSV.IsSuppressEvents = False
				End Try
			End With
		End Sub
		Public Sub SetControlInitialValues()
		End Sub
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.AssetSerialNo
		End Function

		Public Function Main_PreSave() As Boolean

			With _cfg.Fields
				Dim errorList As New List(Of String)

				'Return the controls requiring user input that are not populated 
				If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)

				Return errorList.Count = 0
			End With
		End Function

		''' <summary>
		''' On success the returned value becomes the new AssetID and the screen is no longer dirty.
		''' On failure the error is logged unless it is a validation result, and it is then shown to
		''' the user. The row-version flag is copied in both cases.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				Dim result As ProcResult = APSV.DataLayer.Asset_UpdateAssetType.Execute(.AssetID, .NewAssetTypeIDComboBox.SelectedValue)

				If result.Success Then
					.AssetID = result.ReturnValue
					IsDirty = False
				Else
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				_cfg.HasRowVersionValidation = result.HasRowVersionValidation

				Return result.Success
			End With
		End Function
	End Class
End Namespace
