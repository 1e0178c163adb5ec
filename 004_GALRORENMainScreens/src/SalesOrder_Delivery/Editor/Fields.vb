' Builds the controls and state values for the receive-consignment delivery editor, setting
' captions, fonts, numeric limits and display formats in the constructor. DataBinder reads and
' writes these properties: SalesOrderID, SalesOrderFullName and Undo carry the order state, and
' the three masked numeric text boxes carry the editable values. The save button and each data
' control and label share one security group, and the three inputs get the Required design
' permission type. Only the pallet count is marked IsRequired, matching the asterisk in its label.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrder_Delivery.Editor
  Public Class Fields
    Implements IFields

    'Refers to the main configuration above
    Private ReadOnly _cfg As Configuration

    'Mandatory - Base controls
    Public Property HeaderPanelTitleLabel As Labels.Label
    Public Property HeaderPanelSubTitleLabel As Labels.Label
    Public Property HeaderPanelUserInfoLabel As Labels.Label
    Public Property AppScreenID As Integer? = 4074
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button


    ''' <summary>
    ''' Shown as the header subtitle through DataBinder.GetScreenSubTitle.
    ''' </summary>
    Public Property SalesOrderFullName As String = Nothing
    Public Property SalesOrderID As Integer? = Nothing
    ''' <summary>
    ''' Nullable, but DataBinder sets it to False on the first refresh and passes it to the save
    ''' procedure.
    ''' </summary>
    Public Property Undo As Boolean? = Nothing

    'Data Fields

    Public Property DeliveryPalletCountTextBox_Label As Labels.Label
    Public Property DeliveryPalletCountTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)

    Public Property UnloadedWeightTextBox_Label As Labels.Label
    Public Property UnloadedWeightTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property WeighbridgeTicketNoTextBox_Label As Labels.Label
    Public Property WeighbridgeTicketNoTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)


    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration

      HeaderPanelTitleLabel = New Labels.Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "Receive Consignment"
      }
      ' Has no caption here; its text comes from the order's full name.
      HeaderPanelSubTitleLabel = New Labels.Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
      }

      MainCancelButton = New Buttons.Button With {
        .Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False
      }

      MainSaveButton = New Buttons.Button With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False
      }
      MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Order Receive"


      ' "n0" shows group separators with no decimals, so 1200 displays as "1,200". MaxLength 9
      ' allows up to 999,999,999, which is within the Integer range.
      DeliveryPalletCountTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {
        .Name = "DeliveryPalletCountTextBox",
        .IsRequired = True,
        .MinValue = 0,
        .MaxValue = 2000000000,
        .MaxLength = 9,
        .FormatString = "n0",
        .Height = 23
      }
      DeliveryPalletCountTextBox.ControlPermissions.SecurityGroup = "Consignment Order Receive"
      DeliveryPalletCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
      DeliveryPalletCountTextBox_Label = New Labels.Label With {.Caption = "No of Pallets: *"}
      DeliveryPalletCountTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Receive"

      ' Holds a Decimal, but "n0" displays whole kilograms, so 1234.6 displays as "1,235".
      UnloadedWeightTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {
        .Name = "UnloadedWeightTextBox",
        .MinValue = 0,
        .MaxValue = 100000000000D,
        .MaxLength = 28,
        .FormatString = "n0",
        .Height = 23
      }
      UnloadedWeightTextBox.ControlPermissions.SecurityGroup = "Consignment Order Receive"
      UnloadedWeightTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
      UnloadedWeightTextBox_Label = New Labels.Label With {.Caption = "Unloaded Weight (kg):"}
      UnloadedWeightTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Receive"

      ' "d0" shows plain digits with no group separators, so 12345 displays as "12345".
      WeighbridgeTicketNoTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {
        .Name = "WeighbridgeTicketNoTextBox",
        .MinValue = 0,
        .MaxValue = 2000000000,
        .MaxLength = 9,
        .FormatString = "d0",
        .Height = 23
      }
      WeighbridgeTicketNoTextBox.ControlPermissions.SecurityGroup = "Consignment Order Receive"
      WeighbridgeTicketNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
      WeighbridgeTicketNoTextBox_Label = New Labels.Label With {.Caption = "Weighbridge Ticket No:"}
      WeighbridgeTicketNoTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Receive"

    End Sub


  End Class
End Namespace
