' Builds the controls of the invoice line type editor as auto-properties whose initialisers set
' each control's name, caption, height or font, and pairs every input with a label that carries
' its caption. The constructor keeps the passed configuration and then puts every input and its
' label into the "Invoice Line Types" security group. Because VB runs property initialisers before
' the constructor body, each control already exists when the constructor reaches it. The class
' also exposes header labels, a close button, a screen ID and a nullable record ID for the screen
' that uses it.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace InvoiceLineType.Editor
Public Class Fields : Implements IFields

    Dim _cfg As Configuration

    ''' <summary>
    ''' To add a new input, add its control and _Label properties below and a matching block here. A
    ''' control left out of this list keeps whatever security group its own defaults give it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Inputs get both the group and Edit as their design permission type, while labels get the
        ' group only, so no label has a design permission type set in this constructor.
        InternalDescTextBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        InternalDescTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        InternalDescTextBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        InvoiceLineFormatNameTextBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        InvoiceLineFormatNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        InvoiceLineFormatNameTextBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        InvoiceLineTypeNameTextBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        InvoiceLineTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        InvoiceLineTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        InvoicePriceBasisNameTextBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        InvoicePriceBasisNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        InvoicePriceBasisNameTextBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        InvoiceTypeNameTextBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        InvoiceTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        InvoiceTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        IsAllowNegativePriceCheckBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        IsAllowNegativePriceCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsAllowNegativePriceCheckBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        IsInvoiceToManufacturerClientCheckBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        IsInvoiceToManufacturerClientCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsInvoiceToManufacturerClientCheckBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        IsPriceByAssetTypeCheckBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        IsPriceByAssetTypeCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsPriceByAssetTypeCheckBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        NominalCodeTextBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        NominalCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        NominalCodeTextBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"

        PriceDescTextBox.ControlPermissions.SecurityGroup = "Invoice Line Types"
        PriceDescTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        PriceDescTextBox_Label.ControlPermissions.SecurityGroup = "Invoice Line Types"
    End Sub

    ''' <summary>
    ''' The title caption is fixed here. The subtitle below gets a font and colour but no caption,
    ''' so its text has to be assigned after construction.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label = New Label() With {
            .Font = StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Invoice Line Type"}

    Public Property HeaderPanelSubTitleLabel As Label = New Label() With {
            .Font = StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Drawing.Color.Yellow}

    ''' <summary>
    ''' This property has no initialiser, so it stays Nothing until something assigns it. The
    ''' constructor does not touch it, so code reading it must allow for Nothing.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label

    'Required Screen Fields for RunTime Security
    Public Property AppScreenID As Integer? = 5861
    ''' <summary>
    ''' Its Name is "CancelButton" rather than the property name, unlike every other control here,
    ''' so any lookup by name must use that string. DefaultTabStop is turned off for this button
    ''' only.
    ''' </summary>
    Public Property MainCancelButton As Button = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

    ''' <summary>
    ''' Nullable key of the record being edited, Nothing until set, so an unset ID is distinct from
    ''' zero. No control shows it, and it gets no security setup.
    ''' </summary>
    Public Property InvoiceLineTypeID As Integer? = Nothing
    ''' <summary>
    ''' The only multi-line text box, yet it keeps the same height of 23 as the single-line boxes.
    ''' </summary>
    Public Property InternalDescTextBox As NonMaskedTextBox = New NonMaskedTextBox With {
            .Name = "InternalDescTextBox",
            .IsMultiLine = True,
            .Height = 23
            }

    Public Property InternalDescTextBox_Label As Label = New Label With {
         .Caption = "Internal Description:"
         }

    Public Property InvoiceLineFormatNameTextBox As NonMaskedTextBox = New NonMaskedTextBox With {
            .Name = "InvoiceLineFormatNameTextBox",
            .Height = 23}

    Public Property InvoiceLineFormatNameTextBox_Label As Label = New Label With {
         .Caption = "Line Format:"
         }

    Public Property InvoiceLineTypeNameTextBox As NonMaskedTextBox = New NonMaskedTextBox With {
            .Name = "InvoiceLineTypeNameTextBox",
            .Height = 23}

    Public Property InvoiceLineTypeNameTextBox_Label As Label = New Label With {
         .Caption = "Invoice Line Type:"
         }

    Public Property InvoicePriceBasisNameTextBox As NonMaskedTextBox = New NonMaskedTextBox With {
            .Name = "InvoicePriceBasisNameTextBox",
            .Height = 23}

    Public Property InvoicePriceBasisNameTextBox_Label As Label = New Label With {
         .Caption = "Price Basis:"
         }

    Public Property InvoiceTypeNameTextBox As NonMaskedTextBox = New NonMaskedTextBox With {
            .Name = "InvoiceTypeNameTextBox",
            .Height = 23}

    Public Property InvoiceTypeNameTextBox_Label As Label = New Label With {
         .Caption = "Invoice Type:"
         }

    ''' <summary>
    ''' Check boxes get no caption of their own. Their text comes from the paired _Label property,
    ''' which the constructor secures along with the box.
    ''' </summary>
    Public Property IsAllowNegativePriceCheckBox As CheckBox = New CheckBox With {
            .Name = "IsAllowNegativePriceCheckBox",
            .Height = 23}

    Public Property IsAllowNegativePriceCheckBox_Label As Label = New Label With {
         .Caption = "Allow Negative Price?:"
         }

    Public Property IsInvoiceToManufacturerClientCheckBox As CheckBox = New CheckBox With {
            .Name = "IsInvoiceToManufacturerClientCheckBox",
            .Height = 23}

    Public Property IsInvoiceToManufacturerClientCheckBox_Label As Label = New Label With {
         .Caption = "Invoice To Manufacturer Client?:"
         }

    Public Property IsPriceByAssetTypeCheckBox As CheckBox = New CheckBox With {
            .Name = "IsPriceByAssetTypeCheckBox",
            .Height = 23}

    Public Property IsPriceByAssetTypeCheckBox_Label As Label = New Label With {
         .Caption = "Price By Asset Type?:"
         }

    ''' <summary>
    ''' A plain NonMaskedTextBox, so no input mask limits the nominal code's format within this
    ''' class.
    ''' </summary>
    Public Property NominalCodeTextBox As NonMaskedTextBox = New NonMaskedTextBox With {
            .Name = "NominalCodeTextBox",
            .Height = 23}

    Public Property NominalCodeTextBox_Label As Label = New Label With {
         .Caption = "Nominal Code:"
         }

    Public Property PriceDescTextBox As NonMaskedTextBox = New NonMaskedTextBox With {
            .Name = "PriceDescTextBox",
            .Height = 23}

    Public Property PriceDescTextBox_Label As Label = New Label With {
         .Caption = "Price Basis Description:"
         }

End Class
End Namespace
