' Builds the controls and key values for the move-handling-unit editor, and holds the shared cache
' item and the open-time parameters for the screen. Fields creates the header labels, the Save and
' Close buttons, and four name text boxes. All of them are tied to the "Stock Location Move"
' security group. SCREENDATA keeps a single cache item shared by the whole application and drops
' it once the data layer no longer has it or it has expired. SpawnParameters records whether a
' caller supplied a handling unit name.
Option Explicit On
Option Strict On
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Constants
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace StockLocation_MoveHandlingUnit.Editor
Public Class Fields
	Implements IFields

	Private ReadOnly _cfg As Configuration

	Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

	Public Property AppScreenID As Integer? = 5563
	Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

	''' <summary>
	''' Nothing here means no record is loaded. DataBinder checks this value to choose between
	''' cached data and spawn parameters, and Main_Save replaces it with the procedure's return
	''' value.
	''' </summary>
	Public Property StockLocationID As Integer? = Nothing
	Public Property StockLocationTypeName As String = Nothing

	Public Property ParentStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property ParentStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

	Public Property StockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property StockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

	Public Property CurrentLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property CurrentLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

	Public Property CurrentParentStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property CurrentParentStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

	Public Sub New(configuration As Configuration)

		_cfg = configuration

		' Every control built below uses the security group "Stock Location Move", so one
		' permission setting governs the whole screen.
		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14),
																					.ForeColor = System.Drawing.Color.White,
																					.Caption = "Move Handling Unit"}

		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12),
																						.ForeColor = System.Drawing.Color.Yellow}
		' Neither button takes a default tab stop. Only Save is flagged as a data action, and only
		' Save is placed in the security group.
		MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton",
																			   .Caption = "&Close",
																			   .Height = 29,
																			   .DefaultTabStop = False}

		MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True,
																			 .Caption = "&Save",
																			 .Height = 29,
																			 .DefaultTabStop = False}
		MainSaveButton.ControlPermissions.SecurityGroup = "Stock Location Move"

		' The parent name and the handling unit name are both required, limited to 75 characters
		' and read-write. Their labels end in "*" to mark them as required.
		ParentStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ParentStockLocationNameTextBox",
																											.IsRequired = True,
																											.MaxLength = 75,
																											.Height = 23}
		ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
		ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
		ParentStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Stock Location: *"}
		ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

		StockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockLocationNameTextBox",
																									.IsRequired = True,
																									.MaxLength = 75,
																									.Height = 23}
		StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
		StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
		StockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Handling Unit: *"}
		StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

		' The two current-location boxes are hidden by design permission and have no length limit
		' or required flag. In the shown code DataBinder only clears them.
		CurrentLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CurrentLocationNameTextBox",
																										.Height = 23}
		CurrentLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
		CurrentLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
		CurrentLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Current Location:"}
		CurrentLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

		CurrentParentStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CurrentParentStockLocationNameTextBox",
																										.Height = 23}
		CurrentParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
		CurrentParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
		CurrentParentStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Current Stock Location:"}
		CurrentParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

	End Sub

End Class

''' <summary>
''' Module members are shared, so every screen instance reads and replaces the same CacheItem.
''' </summary>
Module SCREENDATA
	Public Property CacheItem As CacheItem

	''' <summary>
	''' Returns False when no item is held. If the data layer no longer has the cache, or the expiry
	''' time is at or before now, the item is cleared before False is returned, so later calls fail
	''' at the first check. Or evaluates both conditions, which is fine because CacheItem is known
	''' to be non-null at that point.
	''' </summary>
	Public Function IsValid() As Boolean

		If CacheItem Is Nothing Then
			Return False
		ElseIf Not APSV.DataLayer.StockLocation_SimpleList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		Else
			Return True
		End If
	End Function

End Module

''' <summary>
''' Values given by the caller that opens this screen; DataBinder reads StockLocationName on the
''' first refresh.
''' </summary>
Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _StockLocationName As String = Nothing
	Public Property StockLocationName As String
		Get
			Return _StockLocationName
		End Get
		Set(value As String)
			_StockLocationName = value
			' Setting a non-null name turns HasSpawnCallValue on. Setting Nothing afterwards does
			' not turn it off, so once True it stays True.
			If value IsNot Nothing Then Me.HasSpawnCallValue = True
		End Set
	End Property

End Class
End Namespace
