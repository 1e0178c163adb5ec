' Pre-navigation checks for the two emailer actions on the summary screen. Each returns an error,
' validation, cancel or success result, which the caller uses to decide whether to queue the job.
' The all-clients check also names the clients that have no active recipient and asks the user to
' confirm.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports System.ComponentModel
Imports GALROREN.Main.Screens.SalesOrderLine_ForeignAssetConfirmedSummary.List.Fields
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_ForeignAssetConfirmedSummary.List

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Declarations"

		''' <summary>
		''' Same configuration instance that the business logic uses.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

		Friend Sub New(config As Configuration)
			MyBase.New
			_cfg = config
		End Sub

#End Region

#Region "Default Custom Methods"

		Friend Function FOREIGNASSETORIGINATORCLIENTEMAILER_ALLCLIENTSBUTTON_PreNav(sender As System.Object, e As System.EventArgs) As ICustomMethodResult

			Dim f = _cfg.Fields

			Dim result As CacheItem

			' A Nothing argument loads the whole summary rather than a single client's rows.
			result = APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.Get(Nothing)
			If Not result.Success Then Return New CustomMethodError(result)
			If result.IsEmpty Then Return New CustomMethodValidation("* There are no Originator Client Emails to be sent")

			Dim missingContactMsg As String = Nothing
			' Collects the names of the rows whose no-active-recipient flag is True, one bullet
			' per line.
			For Each dr As DataRow In GeneralHelpers.Filter(result.Data, SalesOrderLine_ForeignAssetConfirmedSummaryList.Fields.HASNOACTIVEFOREIGNASSETRECIPIENT, True).Rows
				missingContactMsg &= String.Format("{0}* '{1}'", vbNewLine, dr.Field(Of String)(SalesOrderLine_ForeignAssetConfirmedSummaryList.Fields.ORIGINATORCLIENTNAME))
			Next
			' Stays Nothing when no rows are flagged, so the prompt has no extra text; for clients
			' 'A' and 'B' it adds two blank lines, the heading, then lines "* 'A'" and "* 'B'".
			If missingContactMsg IsNot Nothing Then missingContactMsg = String.Format("{0}{1}The following Originator Client(s) do not have a Foreign Asset Notification Contact and will be excluded:{2}{3}", vbNewLine, vbNewLine, vbNewLine, missingContactMsg)

			' Any answer other than Yes cancels the action.
			If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to send the Foreign Assets Originator Email to ALL Originator Clients?{0}", missingContactMsg), False) <> DialogResult.Yes Then Return New CustomMethodCancel()

			Return New CustomMethodSuccess()

		End Function


		''' <summary>
		''' Two checks: the client must have summary rows, and it must have at least one recipient;
		''' the first failure decides the result.
		''' </summary>
		Friend Function Grid_ForeignAssetOriginatorClientEmailerButton_PreNav(sender As Object, row As GridRow) As ICustomMethodResult

			Dim f = _cfg.Fields

			Dim result As CacheItem = APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.Get(row.Value(Grid_Columns.OriginatorClientID))
			If Not result.Success Then Return New CustomMethodError(result)
			If result.IsEmpty Then Return New CustomMethodValidation(String.Format("* There are no Originator Client Emails to be sent for '{0}'", row.Value(Grid_Columns.OriginatorClientName)))

			result = APSV.DataLayer.ForeignAsset_OriginatorRecipientList.Get(row.Value(Grid_Columns.OriginatorClientID))
			If Not result.Success Then Return New CustomMethodError(result)
			If result.IsEmpty Then Return New CustomMethodValidation(String.Format("* '{0}' does not have a Foreign Asset Notification Contact", row.Value(Grid_Columns.OriginatorClientName)))

			Return New CustomMethodSuccess()

		End Function

#End Region

	End Class

End Namespace
