' Holds the controls and plain values that the stock-location completion screen works with. They
' are created once in the constructor and then read and written by Configuration, DataBinder and
' Controller. The save button, the warning text box and its label share the "Stocktake Complete"
' security group, which Configuration checks on entry and applies in ApplyInitialPermissions. The
' close button and header controls carry no group.
Imports RalnoRo.WinForms.Security

Namespace StocktakeStockLocation_StockLocationComplete.Editor
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields


#Region "Declarations"
  Private ReadOnly _cfg As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.Configuration

#Region "Header Properties"
  Public Property HeaderPanelTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelUserInfoLabel() As RalnoRo.WinForms.Controls.Labels.Label
#End Region
#End Region

#Region "Properties"

#Region "AppScreen properties"
  Public Property AppScreenID() As Integer? = 5823

#End Region

#Region "UI properties "
  Public Property MainSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
#End Region

#Region "Screen Properties "
  ''' <summary>
  ''' Plain values rather than controls. DataBinder resets them on first load, fills the ID from the
  ''' spawn parameters and the name from the cached record, and passes ID and YNAnswerID to the
  ''' completion call.
  ''' </summary>
  Public Property StockLocationName As String = Nothing
  Public Property StocktakeStockLocationID As Integer? = Nothing
  Public Property PendingCount As Integer? = Nothing
  Public Property PendingInPendingHUCount As Integer? = Nothing
  Public Property PendingInUnexpectedHUCount As Integer? = Nothing
  Public Property YNAnswerID As Integer? = Nothing

  Public Property WarningMessageTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property WarningMessageTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#End Region

#Region "Methods"

#Region "Initialise/Cleanup"
  Public Sub New(config As Global.GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.Configuration)
    _cfg = config

    HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()
    With HeaderPanelTitleLabel
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False)
      .ForeColor = System.Drawing.Color.White
      .Caption = "Complete Warehouse Stock Location"
    End With

    HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()
    With HeaderPanelSubTitleLabel
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False)
      .ForeColor = System.Drawing.Color.Yellow
    End With

    ' Configuration.IsCancelButtonActive compares against the Name "CancelButton", so renaming it
    ' breaks that check.
    MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .Name = "CancelButton",
        .Height = 29,
        .Caption = "&Close",
        .DefaultTabStop = False}

    ' Configuration.ShowScreen replaces the &Save caption with Complete. IsDataAction is set only
    ' on this button.
    MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .Height = 29,
        .Caption = "&Save",
        .IsDataAction = True,
        .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "Stocktake Complete"

    WarningMessageTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
        .Name = "WarningMessageTextBox",
        .Height = 23,
        .IsMultiLine = True}
    WarningMessageTextBox.ControlPermissions.SecurityGroup = "Stocktake Complete"
    ' The summary box has ReadOnly as its design permission, while the save button and label rely
    ' on the security group alone.
    WarningMessageTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    WarningMessageTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Caption = "Stock Location Summary:"}
    WarningMessageTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake Complete"


  End Sub


#End Region

#Region "Enabling/Disabling of Fields "

#End Region

#End Region
End Class
End Namespace
