' Holds the editor's controls and the values bound to them: header labels, Close and Save buttons,
' the text box for the new serial number, and the line id, asset id and current serial number. The
' constructor builds the controls, and View places these same instances on screen while DataBinder
' reads and writes their values. The Save button, text box and label all share one security group,
' so a single permission setting governs editing.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_AssetSerialNo.Editor
  Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    'ScreenHeader Controls
    Public Property HeaderPanelTitleLabel As Labels.Label
    Public Property HeaderPanelSubTitleLabel As Labels.Label
    Public Property HeaderPanelUserInfoLabel As Labels.Label
    Public Property AppScreenID As Integer? = 5729

    'Standard AppScreen Actions
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button

    ''' <summary>
    ''' Filled from the spawn parameters on refresh and replaced by the id returned from a
    ''' successful save.
    ''' </summary>
    Public Property SalesOrderLineID As Integer? = Nothing

    Public Property AssetID As Integer? = Nothing
    ''' <summary>
    ''' The serial number read from the data layer, also returned as the screen subtitle; the typed
    ''' new value lives in NewAssetSerialNoTextBox instead.
    ''' </summary>
    Public Property AssetSerialNo As String = Nothing

    Public Property NewAssetSerialNoTextBox_Label As Labels.Label
    Public Property NewAssetSerialNoTextBox As TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)

      _cfg = configuration

      HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Change Asset Serial No"}
      ' No caption is set here, unlike the title.
      HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

      MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      ' Only Save is marked as a data action; Close is not.
      MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Asset Serial Number Edit"

      ' Required and limited to 25 characters.
      NewAssetSerialNoTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NewAssetSerialNoTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
      NewAssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Asset Serial Number Edit"
      ' Only the text box gets the Modify permission type; the button and label get the group
      ' alone.
      NewAssetSerialNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
      NewAssetSerialNoTextBox_Label = New Labels.Label With {.Caption = "New Serial No: *"}
      NewAssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset Serial Number Edit"

    End Sub

  End Class
End Namespace
