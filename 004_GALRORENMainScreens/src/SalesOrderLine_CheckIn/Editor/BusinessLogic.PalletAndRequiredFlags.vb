' Handles Enter-key and value-changed events for a check-in editor screen. It keeps derived
' display values and "required" captions in step with the values held in _cfg.Fields. Every
' handler uses the same guard: a ScreenDataException or any other exception goes to
' _cfg.SetAbortAndClose, and the Finally block reports a critical screen error through MainForm
' whenever the abort flag is set. The delivery-pallet stock-location handler fills four related
' fields and then calls SalesOrderID_TextChanged, so the change flows on to what depends on the
' sales order. Some required-flag handlers also clear their combo box when the flag is off, and
' some call RefreshState.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_CheckIn.Editor
	Partial Public Class BusinessLogic


#Region "CONTROL EVENTS"

		''' <summary>
		''' Enter in the layer-count box goes to the shared CustomMethods.EnterKeyPressed; this
		''' handler adds only the error guard around it.
		''' </summary>
		Public Sub LayerCountTextBox_EnterKeyPressed(sender As Object, e As EventArgs)
			Try
				_cfg.CustomMethods.EnterKeyPressed(sender, e)
			Catch saex As ScreenDataException
				' ScreenDataException is caught before the general Exception so that its parameter
				' text and user-facing message reach SetAbortAndClose.
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Placed in Finally so the screen is reported as failed whichever catch set the
				' abort flag; if the flag was already set before this handler ran, it is reported
				' here as well.
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Same delegation and guard as the layer-count handler, for the asset model combo box.
		''' </summary>
		Public Sub AssetModelIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
			Try
				_cfg.CustomMethods.EnterKeyPressed(sender, e)
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "SCREEN CONTROL VALUE-CHANGED"

		Public Sub CompositeOwnerClientID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' An empty owner client ID clears the name box instead of looking it up, so no
					' query runs without a key.
					If .CompositeOwnerClientID.HasValue Then
						' Loads the client record and reads only its CLIENTNAME column as a
						' string.
						.CompositeOwnerClientNameTextBox.Value = Helpers.APSV.DataLayer.Client_Simple.Get(.CompositeOwnerClientID) _
									.GetSingleValue(Of String)(Client_Simple.Fields.CLIENTNAME)
					Else
						.CompositeOwnerClientNameTextBox.Value = Nothing
					End If
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub DeliveryPalletStockLocationID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Four separate checks of the same ID fill the consignment client name,
					' location ID, location name and sales order ID from two data sources. Each
					' field is cleared to Nothing when the stock-location ID is empty.
					If .DeliveryPalletStockLocationID.HasValue Then
						.ConsignmentClientName = Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn _
							.Get(.DeliveryPalletStockLocationID).GetSingleValue(Of String)(StockLocation_DeliveryPalletCheckIn.Fields.CONSIGNMENTCLIENTNAME)
					Else
						.ConsignmentClientName = Nothing
					End If
					If .DeliveryPalletStockLocationID.HasValue Then
						' LOCATIONID is read as Integer? so a record without a location gives
						' Nothing rather than zero.
						.DeliveryPalletLocationID = Helpers.APSV.DataLayer.StockLocation_SimpleList _
							.Get(.DeliveryPalletStockLocationID).GetSingleValue(Of Integer?)(StockLocation_SimpleList.Fields.LOCATIONID)
					Else
						.DeliveryPalletLocationID = Nothing
					End If
					If .DeliveryPalletStockLocationID.HasValue Then
						.DeliveryPalletStockLocationName = Helpers.APSV.DataLayer.StockLocation_SimpleList _
							.Get(.DeliveryPalletStockLocationID).GetSingleValue(Of String)(StockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
					Else
						.DeliveryPalletStockLocationName = Nothing
					End If
					If .DeliveryPalletStockLocationID.HasValue Then
						' The sales order comes from the delivery-pallet check-in source, not the
						' simple stock-location list used for the location fields.
						.SalesOrderID = Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn _
							.Get(.DeliveryPalletStockLocationID).GetSingleValue(Of Integer?)(StockLocation_DeliveryPalletCheckIn.Fields.SALESORDERID)
					Else
						.SalesOrderID = Nothing
					End If

					' Must follow the sales order assignment above so the dependent handler sees
					' the new value, including Nothing when the stock location was cleared.
					SalesOrderID_TextChanged(sender, e)
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub IsAssetModelReq_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' The trailing asterisk marks the model as required; only the caption changes
					' and the selected model is kept.
					If .IsAssetModelReq Then
						.AssetModelIDComboBox_Label.Caption = "Model: *"
					Else
						.AssetModelIDComboBox_Label.Caption = "Model: "
					End If
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub IsBadgeClientReq_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .IsBadgeClientReq Then
						.BadgeClientIDComboBox_Label.Caption = "Badge: *"
					Else
						.BadgeClientIDComboBox_Label.Caption = "Badge: "
					End If
					' Turning the badge requirement off discards any chosen badge client so that
					' no stale value remains. RefreshState then updates the screen for the new
					' flag.
					If Not .IsBadgeClientReq Then .BadgeClientIDComboBox.SelectedValue = Nothing
					RefreshState()
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub IsCheckInPhotoReq_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .IsCheckInPhotoReq Then
						.HasCheckInPhotoCheckBox_Label.Caption = "Check In Photo: *"
					Else
						.HasCheckInPhotoCheckBox_Label.Caption = "Check In Photo: "
					End If
					' Only the caption changes before RefreshState; the photo checkbox value is
					' kept, unlike the badge, clean and label handlers, which clear their
					' selection.
					RefreshState()
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub IsCleanAtCheckInReq_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .IsCleanAtCheckInReq Then
						.CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: *"
					Else
						.CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: "
					End If
					' Clears the cleaned answer once it is no longer required. This handler does
					' not call RefreshState.
					If Not .IsCleanAtCheckInReq Then .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub IsLabelClientReq_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .IsLabelClientReq Then
						.LabelClientIDComboBox_Label.Caption = "Label: *"
					Else
						.LabelClientIDComboBox_Label.Caption = "Label: "
					End If
					' Clears the label client when the flag is off, matching the badge handler but
					' without a RefreshState call.
					If Not .IsLabelClientReq Then .LabelClientIDComboBox.SelectedValue = Nothing
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		''' <summary>
		''' Caption only: the manufacturer selection is left as it is when the requirement changes.
		''' </summary>
		Public Sub IsManufacturerReq_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .IsManufacturerReq Then
						.ManufacturerIDComboBox_Label.Caption = "Manufacturer: *"
					Else
						.ManufacturerIDComboBox_Label.Caption = "Manufacturer: "
					End If
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		''' <summary>
		''' Caption only, for the manufacturer serial text box; its text is not cleared when the
		''' requirement is turned off.
		''' </summary>
		Public Sub IsManufacturerSerialNoReq_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .IsManufacturerSerialNoReq Then
						.ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: *"
					Else
						.ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: "
					End If
				End With
			Catch saex As ScreenDataException
				_cfg.SetAbortAndClose(saex, saex.Message, saex.ParameterText, saex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

	End Class
End Namespace
