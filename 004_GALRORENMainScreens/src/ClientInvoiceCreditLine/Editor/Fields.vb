' Builds every control that the credit-line editor shows, along with the record keys and flags it
' carries, all in the constructor. The header labels and the Save and Close buttons come first,
' then each input control with its caption label. Each input control and its label is put in the
' "Client Invoices" security group, and each input control also gets a ReadOnly design permission
' type. The combo boxes are created empty, and no events are wired here, so loading data and
' handling input must happen elsewhere.
Option Explicit On
Option Infer Off
Option Strict On

Namespace ClientInvoiceCreditLine.Editor


  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    Private ReadOnly _cfg As Configuration

#Region "Standard"
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' A nullable screen identifier preset to a fixed value, which callers can overwrite or set to
    ''' Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 6058
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
#End Region

#Region "Non-Standard"
    ''' <summary>
    ''' These keys and flags start as Nothing, meaning "not yet supplied". For the Boolean? flags,
    ''' Nothing is not the same as False, so readers must check HasValue before using the value.
    ''' </summary>
    Public Property ClientInvoiceCreditLineID As Integer? = Nothing
    Public Property ClientInvoiceID As Integer? = Nothing
    Public Property IsFutureVersion As Boolean? = Nothing
    Public Property IsManual As Boolean? = Nothing
    Public Property IsNCRRefReq As Boolean? = Nothing
    Public Property DebitCreditInvoiceLineTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DebitCreditInvoiceLineTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property DescriptionTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DescriptionTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ItemPriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ItemPriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property NCRRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property NCRRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property RelatedClientInvoiceSummaryLineIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property RelatedClientInvoiceSummaryLineIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
#End Region


    ''' <summary>
    ''' The configuration is only stored here. Controls are created in a fixed order: header,
    ''' buttons, then each input control followed by its label.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration


      HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
           .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
           .ForeColor = Color.White,
           .Caption = "Add Credit Line"
           }

      HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
           .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
           .ForeColor = Color.Yellow
           }

      MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
           .Name = "CancelButton",
           .Caption = "&Close",
           .Height = 29,
           .DefaultTabStop = False
           }

      ' Of the two main buttons, only Save is marked as a data action and placed in the security
      ' group. Close gets neither.
      MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
           .IsDataAction = True,
           .Caption = "&Save",
           .Height = 29,
           .DefaultTabStop = False
           }
    MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"

      ' Captions ending in " *" go with controls that have IsRequired = True: line type,
      ' description, price and quantity. If one of these settings changes, change the other to
      ' match.
      DebitCreditInvoiceLineTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
         .Name = "DebitCreditInvoiceLineTypeIDComboBox",
         .IsRequired = True,
         .Height = 23
         }
    DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
    ' Labels receive only the security group. The ReadOnly design permission type is set on the
    ' input controls alone.
    DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

      DebitCreditInvoiceLineTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
         .Caption = "Credit Line Type: *"
         }
    DebitCreditInvoiceLineTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

      ' A multi-line text box that accepts up to 250000 characters but starts with the same
      ' 23-pixel height as the single-line boxes.
      DescriptionTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
         .Name = "DescriptionTextBox",
         .IsRequired = True,
         .MaxLength = 250000,
         .IsMultiLine = True,
         .Height = 23
         }
    DescriptionTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
    DescriptionTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

      DescriptionTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
         .Caption = "Description: *"
         }
    DescriptionTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

      ' Accepts 0 up to 1000000000000. That upper value has exactly 13 digits, which matches
      ' MaxLength 13. The "c2" format string displays the value as currency with two decimal
      ' places.
      ItemPriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {
         .Name = "ItemPriceTextBox",
         .IsRequired = True,
         .MinValue = 0D,
         .MaxValue = 1000000000000D,
         .MaxLength = 13,
         .FormatString = "c2",
         .Height = 23
         }
    ItemPriceTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
    ItemPriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

      ItemPriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
         .Caption = "Item Credit: *"
         }
    ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

      ' A zero quantity is allowed. The maximum of 2000000000 stays below Int32.MaxValue
      ' (2147483647), and "n0" shows group separators with no decimals.
      ItemQtyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {
         .Name = "ItemQtyTextBox",
         .IsRequired = True,
         .MinValue = 0,
         .MaxValue = 2000000000,
         .MaxLength = 9,
         .FormatString = "n0",
         .Height = 23
         }
    ItemQtyTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
    ItemQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

      ItemQtyTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
         .Caption = "Item Qty: *"
         }
    ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

      ' Optional, so its label has no asterisk. Input is limited to 10 characters.
      NCRRefTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
         .Name = "NCRRefTextBox",
         .MaxLength = 10,
         .Height = 23
         }
    NCRRefTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
    NCRRefTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

      NCRRefTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
         .Caption = "NCR Ref No:"
         }
    NCRRefTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

      ' Optional, unlike the line-type combo box. It has no IsRequired setting and its label has
      ' no asterisk.
      RelatedClientInvoiceSummaryLineIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
         .Name = "RelatedClientInvoiceSummaryLineIDComboBox",
         .Height = 23
         }
    RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
    RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

      RelatedClientInvoiceSummaryLineIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
         .Caption = "Related Invoice Line:"
         }
    RelatedClientInvoiceSummaryLineIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

    End Sub

  End Class

End Namespace
