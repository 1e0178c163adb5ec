' Sets up the fixed configuration for the screen captioned "Add Transfer Order": its screen
' number, the empty starting values of the order's data fields, and the header, button and input
' controls it shows. All of this happens once in the constructor, and the results are exposed as
' properties through the IFields interface. The Save button, the four input controls and their
' labels all share the security group "Consignment Order Add", so one permission setting governs
' all of them. Each input control has a matching caption label, named after the control with a
' _Label suffix.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Layouts
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Group_Boxes
Imports RalnoRo.WinForms.Controls.Checkboxes

Namespace SalesOrder_Add.Editor

Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
    Public Property AppScreenID As System.Nullable(Of System.Int32)
    Public Property MainSaveButton As Controls.Buttons.Button
    Public Property MainCancelButton As Controls.Buttons.Button
    ''' <summary>
    ''' These are data values, not controls. Each is Nullable so that an unset field can be told
    ''' apart from 0 or False, and the constructor starts every one of them with no value.
    ''' </summary>
    Public Property CollectionAddressID As System.Nullable(Of System.Int32)
    Public Property ConsignmentClientID As System.Nullable(Of System.Int32)
    Public Property ExpectedPalletCount As System.Nullable(Of System.Int32)
    Public Property IsChargeable As System.Nullable(Of System.Boolean)
    Public Property IsNonConforming As System.Nullable(Of System.Boolean)
    Public Property LocationID As System.Nullable(Of System.Int32)
    Public Property NonConformanceNotes As System.String
    Public Property OrderNotes As System.String
    Public Property OriginatorClientID As System.Nullable(Of System.Int32)
    Public Property RepatriatedFromClientID As System.Nullable(Of System.Int32)
    Public Property SalesOrderID As System.Nullable(Of System.Int32)
    Public Property SalesOrderLoadID As System.Nullable(Of System.Int32)
    Public Property SalesOrderTypeID As System.Nullable(Of System.Int32)
    Public Property TransportCost As System.Nullable(Of System.Decimal)
    Public Property IsIncoming As System.Nullable(Of System.Boolean)
    Public Property IsInvoiceGroup As System.Nullable(Of System.Boolean)
    Public Property IsRepatriationTransfer As System.Nullable(Of System.Boolean)
    ''' <summary>
    ''' Unlike the values above, this is a plain String, so its empty state is Nothing rather than a
    ''' Nullable without a value.
    ''' </summary>
    Public Property SalesOrderTypeName As System.String
    ''' <summary>
    ''' An asterisk in a caption matches IsRequired on the paired control; only the invoice
    ''' requirement combo has both.
    ''' </summary>
    Public Property ClientInvoiceGroupTypeIDComboBox_Label As Controls.Labels.Label
    Public Property ClientInvoiceGroupTypeIDComboBox As Controls.ComboBoxes.ComboBox
    Public Property InvalidAssetCountTextBox_Label As Controls.Labels.Label
    Public Property InvalidAssetCountTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property ClientInvoiceGroupIDComboBox_Label As Controls.Labels.Label
    Public Property ClientInvoiceGroupIDComboBox As Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientNameTextBox_Label As Controls.Labels.Label
    Public Property ConsignmentClientNameTextBox As Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Sets the screen number, clears every data value, stores the configuration and creates the
    ''' controls. Nothing here loads data, so the values start empty and no combo box has items yet.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)

        ' Configuration. Include all properties that need to be updated per screen here, as to reduce boilerplate code.

        Me.AppScreenID = 6125

        ' Assigning Nothing leaves each Nullable with HasValue False, and it leaves the two String
        ' properties null rather than an empty string.
        Me.CollectionAddressID = Nothing
        Me.ConsignmentClientID = Nothing
        Me.ExpectedPalletCount = Nothing
        Me.IsChargeable = Nothing
        Me.IsNonConforming = Nothing
        Me.LocationID = Nothing
        Me.NonConformanceNotes = Nothing
        Me.OrderNotes = Nothing
        Me.OriginatorClientID = Nothing
        Me.RepatriatedFromClientID = Nothing
        Me.SalesOrderID = Nothing
        Me.SalesOrderLoadID = Nothing
        Me.SalesOrderTypeID = Nothing
        Me.TransportCost = Nothing
        Me.IsIncoming = Nothing
        Me.IsInvoiceGroup = Nothing
        Me.IsRepatriationTransfer = Nothing
        Me.SalesOrderTypeName = Nothing

        _cfg = configuration

        ' The title is drawn at font size 14 in white. The subtitle is drawn at size 12 in yellow
        ' and gets no caption here.
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Add Transfer Order"}
        HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = System.Drawing.Color.Yellow}

        ' The ampersand marks the access-key letter in the usual WinForms way, so Close responds
        ' to Alt+C and Save to Alt+S.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}


        ' Only Save is flagged as a data action, and only Save is placed under the security group;
        ' Close has no permission setting here.
        MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False}

        MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Order Add"

        ' Of all the inputs, only this one is required. Both combo boxes use DisabledAndFaded as
        ' their design permission type, while both text boxes use ReadOnly.
        ClientInvoiceGroupTypeIDComboBox = New ComboBox With {.Name = "ClientInvoiceGroupTypeIDComboBox", .IsRequired = True, .Height = 23}
        ClientInvoiceGroupTypeIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
        ClientInvoiceGroupTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DisabledAndFaded
        ' The labels get the security group but no DesignPermissionType of their own.
        ClientInvoiceGroupTypeIDComboBox_Label = New Label With {.Caption = "Invoice Requirement: *"}
        ClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"
        ' The n0 format shows whole numbers with group separators and no decimals, so 1234
        ' displays as 1,234 under an English culture.
        InvalidAssetCountTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "InvalidAssetCountTextBox", .FormatString = "n0", .Height = 23}
        InvalidAssetCountTextBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
        InvalidAssetCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvalidAssetCountTextBox_Label = New Label With {.Caption = "No of Invalid Assets:"}
        InvalidAssetCountTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"
        ClientInvoiceGroupIDComboBox = New ComboBox With {.Name = "ClientInvoiceGroupIDComboBox", .Height = 23}
        ClientInvoiceGroupIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
        ClientInvoiceGroupIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DisabledAndFaded
        ClientInvoiceGroupIDComboBox_Label = New Label With {.Caption = "Invoice Group:"}
        ClientInvoiceGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"
        ' The client's name is shown read-only. The client's ID is kept in the ConsignmentClientID
        ' value, not in a control.
        ConsignmentClientNameTextBox = New NonMaskedTextBox With {.Name = "ConsignmentClientNameTextBox", .Height = 23}
        ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
        ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ConsignmentClientNameTextBox_Label = New Label With {.Caption = "Consignment Client:"}
        ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

    End Sub


End Class
End Namespace
