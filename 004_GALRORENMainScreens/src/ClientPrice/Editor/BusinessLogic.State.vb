' Derives a State snapshot from the current field values and turns it into Hide rules for the
' editor's combo boxes. RefreshState first resets each control's state permission, then sets Hide
' for every rule whose condition holds, and finally applies the permission types. Because the
' rules only ever set Hide, a control is visible only when no rule matches it. Any exception is
' passed to the configuration's abort-and-close path.
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security

Namespace ClientPrice.Editor
	Partial Public Class BusinessLogic
		''' <summary>
		''' Each flag is computed from the live combo selections, so the snapshot is only as current
		''' as the last call.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				' Arguments in order: new record (no ClientPriceID); edit (has ClientPriceID); no
				' asset type selected; HasSmartMeterGroup exactly False; selected invoice line
				' type marked caps-replaced; invoice line type unselected or marked
				' not-priced-by-asset-type. Because of that last flag, with no invoice line type
				' selected the asset model, asset type, hazard group and smart meter group combos
				' are all hidden.
				Return New State((.ClientPriceID Is Nothing),
					(.ClientPriceID IsNot Nothing),
					(Not .AssetTypeIDComboBox.SelectedValue.HasValue),
					GeneralHelpers.ExactMatch(.HasSmartMeterGroup, False),
					(.InvoiceLineTypeIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(.InvoiceLineTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(InvoiceLineType_SimpleList.Fields.ISCAPSREPLACED), True)),
					(Not .InvoiceLineTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.InvoiceLineTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(InvoiceLineType_SimpleList.Fields.ISNOTPRICEBYASSETTYPE), True))
				)
			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields
					' Stored so that CurrentState exposes the same snapshot these rules were
					' applied from.
					_currentState = GetState()
					' Resetting first clears any Hide left from the previous pass, so a control
					' hidden under an old state shows again once its conditions stop holding.
					.MainSaveButton.ControlPermissions.ResetState()
					.MainDeleteButton.ControlPermissions.ResetState()
					.AssetTypeIDComboBox.ControlPermissions.ResetState()
					.ClientIDComboBox.ControlPermissions.ResetState()
					.HazardGroupIDComboBox.ControlPermissions.ResetState()
					.InvoiceLineTypeIDComboBox.ControlPermissions.ResetState()
					.SmartMeterGroupIDComboBox.ControlPermissions.ResetState()
					.AssetModelIDComboBox.ControlPermissions.ResetState()

					' On an existing record every key combo is hidden (asset model here, and asset
					' type, client, hazard group, invoice line type and smart meter group below),
					' so those fields cannot be changed through this screen.
					If _currentState.Edit Then
						.AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.InvoiceLineTypeID_IsNotPriceByAssetType Then
						.AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.Edit Then
						.AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.InvoiceLineTypeID_IsCapsReplaced Then
						.AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.InvoiceLineTypeID_IsNotPriceByAssetType Then
						.AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.Edit Then
						.ClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.Edit Then
						.HazardGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					' Hazard group and smart meter group depend on an asset type. Clearing the
					' asset type hides both, and AssetTypeIDComboBox_SelectedValueChanged clears
					' their values as well.
					If _currentState.HasNoAssetTypeID Then
						.HazardGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.InvoiceLineTypeID_IsNotPriceByAssetType Then
						.HazardGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.Edit Then
						.InvoiceLineTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.Edit Then
						.SmartMeterGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.HasNoAssetTypeID Then
						.SmartMeterGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.HasNoSmartMeterGroup Then
						.SmartMeterGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If
					If _currentState.InvoiceLineTypeID_IsNotPriceByAssetType Then
						.SmartMeterGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hide
					End If

					' Permissions are applied only after all the rules have run, so a control
					' matched by several rules is applied once. The order of the Hide assignments
					' does not matter.
					.AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
					.ClientIDComboBox.ControlPermissions.ApplyPermissionType()
					.HazardGroupIDComboBox.ControlPermissions.ApplyPermissionType()
					.InvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
					.SmartMeterGroupIDComboBox.ControlPermissions.ApplyPermissionType()
					.AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs after either catch and escalates whenever the configuration is flagged to
				' abort, including when one of the catches above set that flag.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
	End Class
End Namespace
