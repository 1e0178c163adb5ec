' Resolves a typed asset serial number into the sales order line and SIM-recovery flag that the
' editor needs, for BusinessLogic.AssetSerialNoTextBox_Validated, and reports the outcome as a
' custom method result. A failed search gives an error, no match gives a validation message, and
' several matches open the asset selector for the user to choose. After a successful lookup, or
' when the serial number is empty, it refreshes the state and permissions so that the SIM controls
' and the Save button reflect the new values.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Parameters
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Layout.Screens

Namespace SalesOrderLine_Destruction.Editor
	
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods
		
		Private ReadOnly _cfg As Configuration
		
		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub
		
		''' <summary>
		''' An empty serial number skips the lookup but still refreshes state and reports success.
		''' The error, validation and cancel outcomes return early, without any refresh.
		''' </summary>
		Friend Function AssetSerialNoTextBox_Validated(sender As System.Object, e As System.EventArgs) As ICustomMethodResult
			With _cfg.Fields
				If .AssetSerialNoTextBox.Value IsNot Nothing Then
					Dim searchResult As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.Get(.AssetSerialNoTextBox.Value,,,)
					Dim searchResultTable As DataTable
					If Not searchResult.Success Then
						Return New CustomMethodError(searchResult)
					ElseIf searchResult.IsEmpty Then
						Return New CustomMethodValidation(String.Format("'{0}' is not an Asset", .AssetSerialNoTextBox.Value))
					ElseIf Not searchResult.IsSingleRow Then
						' The selector opens pre-filtered by the typed serial. The chosen AssetID
						' is then used to narrow the search rows, and exactly one row must remain.
						Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Asset.Selector.Configuration), New Asset.Selector.SpawnParameters() With {.Search = _cfg.Fields.AssetSerialNoTextBox.Value})
						Dim selectorFields As Screens.Asset.Selector.Fields = CType(screenResult.Fields, Screens.Asset.Selector.Fields)
						If screenResult.Result <> DialogResult.Cancel Then
							.AssetID = selectorFields.AssetID
						Else
							Return New CustomMethodCancel()
						End If
						searchResultTable = GeneralHelpers.Filter(searchResult.Data, Common.DAL.Silos.Asset_SimpleSearch.Fields.ASSETID, .AssetID)
						If Not searchResultTable.IsSingleRow Then
							Return New CustomMethodSingleRowDataError(searchResult)
						End If
					Else
						searchResultTable = searchResult.Data
					End If
					' These two values feed Main_IsValid and GetState, which is why the refreshes
					' follow them.
					.SalesOrderLineID = searchResultTable.Rows(0).Field(Of Integer)(Common.DAL.Silos.Asset_SimpleSearch.Fields.SALESORDERLINEID)
					.IsSIMRecoveryAtDestruction = searchResultTable.Rows(0).Field(Of Boolean)(Common.DAL.Silos.Asset_SimpleSearch.Fields.ISSIMRECOVERYATDESTRUCTION)
				End If
			End With
			_cfg.BusinessLogic.RefreshState()
			_cfg.BusinessLogic.Main_RefreshControlPermissions(Nothing)
			Return New CustomMethodSuccess()
		End Function
	End Class
	
End Namespace
