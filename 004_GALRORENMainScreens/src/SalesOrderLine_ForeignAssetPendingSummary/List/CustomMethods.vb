' Pre-navigation checks for the two consignment-emailer actions, each returning a result object
' that BusinessLogic reads to decide whether to queue the email. A data error becomes
' CustomMethodError and missing data becomes CustomMethodValidation with a user message. A
' declined confirmation becomes CustomMethodCancel, and anything else CustomMethodSuccess.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Base.Extensions
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_ForeignAssetPendingSummary.List
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region "Pre-Defined Methods"

#Region "Toolbar"

#End Region

#Region "Screen"

		''' <summary>
		''' Reloads the full summary list from the data layer instead of reading the grid's cache,
		''' and stops with a validation message when the list is empty.
		''' </summary>
		Friend Function FOREIGNASSETCONSIGNMENTCLIENTEMAILER_ALLCLIENTSBUTTON_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
			With _cfg.Fields
				Dim cacheItem = DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.Get()
				If Not cacheItem.Success Then
					Return New CustomMethodError(cacheItem)
				ElseIf cacheItem.IsEmpty Then
					Return New CustomMethodValidation($"* There are no Consignment Client Emails to be sent")

				Else

					Dim inactiveNames As String = Nothing
					' Rows flagged with HASNOACTIVEFOREIGNASSETRECIPIENT are named in the prompt.
					' For flagged clients A and B, the prompt ends with the exclusion heading
					' followed by the lines * 'A' and * 'B'.
					Dim forgeinAssetNotifiedContactNameDT As DataTable = GeneralHelpers.Filter(cacheItem.Data, Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.HASNOACTIVEFOREIGNASSETRECIPIENT, True)

					For Each row As DataRow In forgeinAssetNotifiedContactNameDT.Rows
						inactiveNames &= $"{Environment.NewLine}* '{row.Field(Of String)(Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTNAME)}'"
					Next

					' inactiveNames stays Nothing when no row is flagged, so the prompt then holds
					' only the question.
					If inactiveNames IsNot Nothing Then
						inactiveNames = $"{Environment.NewLine}{Environment.NewLine}The following Consignment Client(s) do not have a Foreign Asset Notification Contact and will be excluded:{inactiveNames}"
					End If


					Dim answer = MessageBoxHelper.ShowYesNo($"Are you sure you want to send the Foreign Assets Consignment Email to ALL Consignment Clients?{inactiveNames}", False)

					' Any answer other than Yes cancels.
					If answer <> DialogResult.Yes Then
						Return New CustomMethodCancel()
					End If

				End If

			End With

			Return New CustomMethodSuccess()
		End Function

#Region "Grid Data"

#End Region

#Region "Grid Buttons"

		''' <summary>
		''' Passes only if the client has pending summary rows and at least one consignment
		''' recipient. An empty result from either list gives a validation message naming the
		''' client.
		''' </summary>
		Friend Function Grid_ForeignAssetConsignmentClientEmailerButton_PreNav(sender As Object, row As GridRow) As ICustomMethodResult
			With _cfg.Fields
				Dim cacheItem = DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.Get(row.Value(Fields.Grid_Columns.ConsignmentClientID))
				If Not cacheItem.Success Then
					Return New CustomMethodError(cacheItem)
				ElseIf cacheItem.IsEmpty Then
					Return New CustomMethodValidation($"* There are no Consignment Client Emails to be sent for '{row.Value(Fields.Grid_Columns.ConsignmentClientName)}'")

				Else

					Dim cacheItem2 = DataLayer.ForeignAsset_ConsignmentRecipientList.Get(row.Value(Fields.Grid_Columns.ConsignmentClientID))
					If Not cacheItem2.Success Then
						Return New CustomMethodError(cacheItem2)
					ElseIf cacheItem2.IsEmpty Then
						Return New CustomMethodValidation($"* '{row.Value(Fields.Grid_Columns.ConsignmentClientName)}' does not have a Foreign Asset Notification Contact")
					End If
				End If
			End With

			Return New CustomMethodSuccess()
		End Function

#End Region

#End Region

#End Region

	End Class
End Namespace
