' Builds and holds the controls for the consignment order add screen, along with nullable slots
' for order values that start empty. The constructor stores the configuration, then creates the
' header labels, the Save and Close buttons, and one input control plus caption label for each
' field. Every control except the Close button, the header labels and the header title label is
' put in the "Consignment Order Add" security group. Each input control's design permission is set
' to Hidden, and four inputs are also locked when APSV.AppInstance is SalesOrderTransfer. That
' instance check runs once, at construction.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.MenuItems
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Emuns
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers

Namespace SalesOrder.Editor

    ''' <summary>
    ''' Implements the <see cref="RalnoRo.WinForms.Interfaces.IFields" />
    ''' </summary>
    ''' <seealso cref="RalnoRo.WinForms.Interfaces.IFields" />
    Public Class Fields
        Implements IFields

#Region " Private Fields "

        ''' <summary>
        ''' The configuration
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Shared Fields "

#End Region

#Region " Form Event Related Fields "

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' The title and subtitle labels are created in the constructor, but
        ''' HeaderPanelUserInfoLabel is not assigned there, so it stays Nothing unless a caller sets
        ''' it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' This is a nullable screen identifier with a preset value, so a caller can override it or
        ''' clear it to Nothing after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4067

        ''' <summary>
        ''' Both buttons are created in the constructor, and only the Save button gets a security
        ''' group.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Defines the order as a non-conformance when set to TRUE
        ''' </summary>
        Public Property IsNonConforming As Boolean? = Nothing

        ''' <summary>
        ''' Defines any non-conformance notes
        ''' </summary>
        Public Property NonConformanceNotes As String = Nothing

        ''' <summary>
        ''' General notes pertaining to the SalesOrder
        ''' </summary>
        Public Property OrderNotes As String = Nothing

        ''' <summary>
        ''' The order value slots from here to IsInvoiceGroup are nullable and start as Nothing,
        ''' which marks them as unset; the constructor never writes to them.
        ''' </summary>
        Public Property SalesOrderID As Integer? = Nothing

        Public Property SalesOrderLoadID As Integer? = Nothing

        ''' <summary>
        ''' TransportCost is a nullable Decimal, so a cost of zero stays distinct from a cost that
        ''' was never given.
        ''' </summary>
        Public Property TransportCost As Decimal? = Nothing

        Public Property IsIncoming As Boolean? = Nothing

        Public Property IsRepatriationTransfer As Boolean? = Nothing

        Public Property IsInvoiceGroup As Boolean? = Nothing
        ''' <summary>
        ''' Each editable field is a pair made of an input control and its caption label. The three
        ''' fields built with IsRequired = True (consignment client, order type and invoice
        ''' requirement) also end their captions with "*".
        ''' </summary>
        Public Property ConsignmentClientIDComboBox_Label As Label
        Public Property ConsignmentClientIDComboBox As ComboBox
        Public Property ExpectedPalletCountTextBox_Label As Label
        ''' <summary>
        ''' This text box is typed to Integer, so its bounds below must stay inside the Integer
        ''' range.
        ''' </summary>
        Public Property ExpectedPalletCountTextBox As MaskedNumericTextBox(Of Integer)
        Public Property IsChargeableCheckBox_Label As Label
        Public Property IsChargeableCheckBox As CheckBox
        Public Property LocationIDComboBox_Label As Label
        Public Property LocationIDComboBox As ComboBox
        Public Property OriginatorClientIDComboBox_Label As Label
        Public Property OriginatorClientIDComboBox As ComboBox
        Public Property RepatriatedFromClientIDComboBox_Label As Label
        Public Property RepatriatedFromClientIDComboBox As ComboBox
        Public Property SalesOrderTypeIDComboBox_Label As Label
        Public Property SalesOrderTypeIDComboBox As ComboBox
        Public Property ClientInvoiceGroupIDComboBox_Label As Label
        Public Property ClientInvoiceGroupIDComboBox As ComboBox
        Public Property ClientInvoiceGroupTypeIDComboBox_Label As Label
        Public Property ClientInvoiceGroupTypeIDComboBox As ComboBox
        Public Property CollectionAddressIDComboBox_Label As Label
        Public Property CollectionAddressIDComboBox As ComboBox

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Fields"/> class.
        ''' </summary>
        ''' <param name="configuration">The configuration.</param>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Define header labels
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Add Consignment Order"}

            ' No Caption is set on the subtitle, so its text must be supplied after construction.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow}

            ' Define the main buttons
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = $"&Close",
                .Height = 29,
                .DefaultTabStop = False}

            ' The Save button is the only button marked IsDataAction, and unlike the Close button
            ' it gets a security group.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = $"&Save",
                .Height = 29,
                .DefaultTabStop = False}
            ' The same group string is repeated literally on every secured control, so renaming
            ' the group means changing each assignment.
            MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' Each input follows the same pattern: a Name matching its property, a height of 23,
            ' the shared security group and a Hidden design permission. Its label gets only the
            ' security group and no design permission.
            ConsignmentClientIDComboBox = New ComboBox With {.Name = "ConsignmentClientIDComboBox", .IsRequired = True, .Height = 23}
            ConsignmentClientIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            ConsignmentClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ConsignmentClientIDComboBox_Label = New Label With {.Caption = "Consignment Client: *"}
            ConsignmentClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' The bounds are Decimal literals. The upper bound of 2,000,000,000 fits under the
            ' Integer maximum of 2,147,483,647. The "d0" format shows a plain integer with no zero
            ' padding, so 12 displays as "12".
            ExpectedPalletCountTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "ExpectedPalletCountTextBox", .MinValue = 0D, .MaxValue = 2000000000D, .MaxLength = 9, .FormatString = "d0", .Height = 23}
            ExpectedPalletCountTextBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            ExpectedPalletCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' The lock is decided from APSV.AppInstance once, when Fields is constructed. If the
            ' instance were to change afterwards, the permission would not be re-evaluated. The
            ' same check appears on three other controls.
            If APSV.AppInstance = DBAppInstance.SalesOrderTransfer Then ExpectedPalletCountTextBox.ControlPermissions.AppInstancePermissionType = PermissionType.Locked
            ExpectedPalletCountTextBox_Label = New Label With {.Caption = "Expected No of Pallets:"}
            ExpectedPalletCountTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' The check box has no IsRequired flag and no "*" caption, so it is not one of the
            ' required fields.
            IsChargeableCheckBox = New CheckBox With {.Name = "IsChargeableCheckBox", .Height = 23}
            IsChargeableCheckBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            IsChargeableCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' In the SalesOrderTransfer instance this check box is locked on top of its Hidden
            ' design permission.
            If APSV.AppInstance = DBAppInstance.SalesOrderTransfer Then IsChargeableCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.Locked
            IsChargeableCheckBox_Label = New Label With {.Caption = "Transport Chargeable?:"}
            IsChargeableCheckBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' Delivery location is optional, so it is built without IsRequired.
            LocationIDComboBox = New ComboBox With {.Name = "LocationIDComboBox", .Height = 23}
            LocationIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            LocationIDComboBox_Label = New Label With {.Caption = "Delivery Location:"}
            LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' The originator combo box follows the same optional pattern as the delivery location.
            OriginatorClientIDComboBox = New ComboBox With {.Name = "OriginatorClientIDComboBox", .Height = 23}
            OriginatorClientIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            OriginatorClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            OriginatorClientIDComboBox_Label = New Label With {.Caption = "Originator:"}
            OriginatorClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' The repatriation source combo box has no instance-specific lock, unlike the invoice
            ' fields.
            RepatriatedFromClientIDComboBox = New ComboBox With {.Name = "RepatriatedFromClientIDComboBox", .Height = 23}
            RepatriatedFromClientIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            RepatriatedFromClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            RepatriatedFromClientIDComboBox_Label = New Label With {.Caption = "Repatriated From Client:"}
            RepatriatedFromClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' Order type is one of the three required inputs, and its caption carries the "*" to
            ' match.
            SalesOrderTypeIDComboBox = New ComboBox With {.Name = "SalesOrderTypeIDComboBox", .IsRequired = True, .Height = 23}
            SalesOrderTypeIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            SalesOrderTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            SalesOrderTypeIDComboBox_Label = New Label With {.Caption = "Consignment Order Type: *"}
            SalesOrderTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' The invoice group combo box is optional but is locked in the SalesOrderTransfer
            ' instance.
            ClientInvoiceGroupIDComboBox = New ComboBox With {.Name = "ClientInvoiceGroupIDComboBox", .Height = 23}
            ClientInvoiceGroupIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            ClientInvoiceGroupIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            If APSV.AppInstance = DBAppInstance.SalesOrderTransfer Then ClientInvoiceGroupIDComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.Locked
            ClientInvoiceGroupIDComboBox_Label = New Label With {.Caption = "Invoice Group:"}
            ClientInvoiceGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' This field is required yet also locked in the SalesOrderTransfer instance, so there
            ' its value must come from somewhere other than user entry.
            ClientInvoiceGroupTypeIDComboBox = New ComboBox With {.Name = "ClientInvoiceGroupTypeIDComboBox", .IsRequired = True, .Height = 23}
            ClientInvoiceGroupTypeIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            ClientInvoiceGroupTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            If APSV.AppInstance = DBAppInstance.SalesOrderTransfer Then ClientInvoiceGroupTypeIDComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.Locked
            ClientInvoiceGroupTypeIDComboBox_Label = New Label With {.Caption = "Invoice Requirement: *"}
            ClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"

            ' The pickup address pair is the last field built, and it follows the optional pattern
            ' with no instance lock.
            CollectionAddressIDComboBox = New ComboBox With {.Name = "CollectionAddressIDComboBox", .Height = 23}
            CollectionAddressIDComboBox.ControlPermissions.SecurityGroup = "Consignment Order Add"
            CollectionAddressIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            CollectionAddressIDComboBox_Label = New Label With {.Caption = "Pickup Address:"}
            CollectionAddressIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Order Add"
        End Sub

#End Region

    End Class

End Namespace
