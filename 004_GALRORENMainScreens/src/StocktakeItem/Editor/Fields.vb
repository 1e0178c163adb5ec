' Builds the controls of the stocktake item editor screen and holds the record identifiers the
' screen works with. The constructor keeps the configuration and styles the two header labels. It
' then creates the Close and Save buttons and four caption/text box pairs. Each text box and
' caption goes into the "Stocktake" security group. Only the stock item text box is required,
' capped at 75 characters and given Edit design permission; the other three text boxes get Show.
' The nullable ID properties start as Nothing and are not set anywhere in this class.
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common

Namespace StocktakeItem.Editor

	Public Class Fields
		Implements IFields

		''' <summary>
		''' Configuration passed to the constructor, kept for the lifetime of this instance.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		#Region " Main Framework Defined Controls "

		Public Property HeaderPanelTitleLabel As Labels.Label
		Public Property HeaderPanelSubTitleLabel As Labels.Label
		Public Property HeaderPanelUserInfoLabel As Labels.Label
		''' <summary>
		''' Defaults to a fixed screen number. Being nullable, it can still be cleared or replaced
		''' by callers.
		''' </summary>
		Public Property AppScreenID As Integer? = 5719

		'Getters
		Public Property MainSaveButton As Buttons.Button
		Public Property MainCancelButton As Buttons.Button

		#End Region

		#Region " Global Screen Properties "

		''' <summary>
		''' Record context for the screen. Each value starts as Nothing, so readers must check
		''' HasValue before using it.
		''' </summary>
		Public Property StocktakeID As Integer?= Nothing
		Public Property StocktakeItemID As Integer?= Nothing
		Public Property StocktakeItemStatusID As Integer?= Nothing
		Public Property StocktakeStockLocationID As Integer?= Nothing
		Public Property TrafficLightID As Integer?= Nothing
		''' <summary>
		''' Tri-state: Nothing means not yet known, which is distinct from an explicit False.
		''' </summary>
		Public Property IsHandlingUnit As Boolean? = Nothing

		#End Region

		#Region " Application Defined Controls "

		Public Property ParentHandlingUnitStockLocationNameTextBox_Label As Labels.Label
		Public Property ParentHandlingUnitStockLocationNameTextBox As TextBoxes.NonMaskedTextBox
		Public Property StockLocationNameTextBox_Label As Labels.Label
		Public Property StockLocationNameTextBox As TextBoxes.NonMaskedTextBox
		Public Property StocktakeItemStatusNameTextBox_Label As Labels.Label
		Public Property StocktakeItemStatusNameTextBox As TextBoxes.NonMaskedTextBox
		Public Property StockLocationStockLocationNameTextBox_Label As Labels.Label
		Public Property StockLocationStockLocationNameTextBox As TextBoxes.NonMaskedTextBox

		#End Region

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' The title gets a fixed caption here. The subtitle gets only a font and colour, so it
			' shows no text until a caption is assigned.
			HeaderPanelTitleLabel = New Labels.Label With {
					.Font = StyleHelper.GetFont(14, False, False),
					.ForeColor = Color.White,
					.Caption = "Add Stock Item"
				}

			HeaderPanelSubTitleLabel = New Labels.Label With {
					.Font = StyleHelper.GetFont(12, False, False),
					.ForeColor = Color.Yellow
				}

			'Cancel butgton
			MainCancelButton = New Buttons.Button With {
					.Name = "CancelButton",
					.Caption = "&Close",
					.Height = 29,
					.DefaultTabStop = False
				}

			' Save is flagged as a data action. Of the two buttons it is the only one given a
			' security group, so only Save falls under the Stocktake group's permissions.
			MainSaveButton = New Buttons.Button With {
					.IsDataAction = True,
					.Caption = "&Save",
					.Height = 29,
					.DefaultTabStop = False
				}

			MainSaveButton.ControlPermissions.SecurityGroup = "Stocktake"

			' Not required and with no length cap. Its Show design permission, rather than Edit,
			' marks it as a display field.
			ParentHandlingUnitStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox With {
					.Name = "ParentHandlingUnitStockLocationNameTextBox",
					.Height = 23
				}

			ParentHandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stocktake"
			ParentHandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Show

			' The caption labels get a security group but no design permission type.
			ParentHandlingUnitStockLocationNameTextBox_Label = New Labels.Label With {
					.Caption = "Parent Handling Unit:"
				}

			ParentHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake"

			' The one field meant for input: required, limited to 75 characters and given Edit
			' permission. The asterisk in its caption mirrors IsRequired.
			StockLocationNameTextBox = New TextBoxes.NonMaskedTextBox With {
					.Name = "StockLocationNameTextBox",
					.IsRequired = True,
					.MaxLength = 75,
					.Height = 23
				}

			StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stocktake"
			StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

			StockLocationNameTextBox_Label = New Labels.Label With {
					.Caption = "Stock Item: *"
				}

			StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake"

			' Display field like the parent handling unit box: same height and Show permission.
			StocktakeItemStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {
					.Name = "StocktakeItemStatusNameTextBox",
					.Height = 23
				}

			StocktakeItemStatusNameTextBox.ControlPermissions.SecurityGroup = "Stocktake"
			StocktakeItemStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Show

			StocktakeItemStatusNameTextBox_Label = New Labels.Label With {
					.Caption = "Status:"
				}

			StocktakeItemStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake"

			' Same display-only setup as the status box.
			StockLocationStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox With {
					.Name = "StockLocationStockLocationNameTextBox",
					.Height = 23
				}

			StockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stocktake"
			StockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Show

			StockLocationStockLocationNameTextBox_Label = New Labels.Label With {
					.Caption = "Warehouse Stock Location:"
				}

			StockLocationStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake"
		End Sub

	End Class

End Namespace
