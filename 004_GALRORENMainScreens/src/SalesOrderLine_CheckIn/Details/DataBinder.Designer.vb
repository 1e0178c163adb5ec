Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_CheckIn.Details

	Partial Class DataBinder

		Public Sub RefreshControls()

			Dim F As Fields = _cfg.Fields

			WFSV.IsSuppressEvents = True

			'****************************
			'Prefill any un-initialised screen data here
			'****************************

			If _cfg.IsInitialised = False Then

				F.DeliveryPalletStockLocationID = Nothing
				F.HasNoUserDefaultLocation = False
				F.IsActive = False
				F.IsDeliveryPalletCheckedIn = False
				F.IsDifferentDeliveryPalletLocation = False
				F.IsDisposalCheckInAndDestroy = False
				F.IsGasRegulatorCheckIn = False
				F.IsNotCheckInPhotoReq = False
				F.IsSalesOrderCheckedIn = False
				F.IsTriageCheckInAndProcess = False

				F.SalesOrderID = Nothing
				F.ConsignmentClientName = Nothing

			End If

			'****************************
			'Load derived or related data into formdata here
			'****************************

			If F.SalesOrderID.HasValue Then
				F.ConsignmentClientName = APSV.DataLayer.SalesOrder.Get(F.SalesOrderID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.CONSIGNMENTCLIENTNAME, True)
			End If

			WFSV.IsSuppressEvents = False

			IsDirty = False

			F = Nothing

		End Sub

		Public Sub SetControlInitialValues()

		End Sub

	End Class

End Namespace
