' Builds the controls for the failure category editor screen: header title and subtitle labels,
' Close, Save and Delete buttons, and a label plus an input control for each of the description,
' name, code and four yes/no flags. The constructor creates everything in one pass. It then places
' Save, Delete, every input and every field label into the "Failure Categories" security group,
' leaving the header labels and the Close button without one. Input controls also get a
' DesignPermissionType of None. The class holds only these instances plus a few nullable values
' for the host to read or set.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Helpers
Imports Label = RalnoRo.WinForms.Controls.Labels.Label
Imports Button = RalnoRo.WinForms.Controls.Buttons.Button
Imports NonMaskedTextBox = RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
Imports CheckBox = RalnoRo.WinForms.Controls.CheckBoxes.CheckBox


Namespace FailureCategory.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' VB object initializers can only assign members of the new object directly, so the nested
        ''' ControlPermissions settings are made in separate statements after each control is
        ''' created.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' Only the title gets a fixed caption; the subtitle starts without one and is yellow
            ' at size 12, versus white at size 14 for the title.
            Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Failure Category"}
            Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Close carries a Name but no IsDataAction or security group, while Save and Delete
            ' are marked IsDataAction and share the screen's security group; all three are 29 high
            ' and have DefaultTabStop False.
            Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Failure Categories"


            ' The description is the only multi-line, optional text field, with a MaxLength of
            ' 250000 and a label that has no asterisk.
            Me.FailureCategoryDescTextBox = New NonMaskedTextBox With {.Name = "FailureCategoryDescTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
            Me.FailureCategoryDescTextBox.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.FailureCategoryDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            Me.FailureCategoryDescTextBox_Label = New Label With {.Caption = "Failure Category Desc:"}
            Me.FailureCategoryDescTextBox_Label.ControlPermissions.SecurityGroup = "Failure Categories"
            ' Name and code are both IsRequired with a MaxLength of 50, and their labels end in "
            ' *" to match.
            Me.FailureCategoryNameTextBox = New NonMaskedTextBox With {.Name = "FailureCategoryNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            Me.FailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.FailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            Me.FailureCategoryNameTextBox_Label = New Label With {.Caption = "Failure Category Name: *"}
            Me.FailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.FailureCodeTextBox = New NonMaskedTextBox With {.Name = "FailureCodeTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            Me.FailureCodeTextBox.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.FailureCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            Me.FailureCodeTextBox_Label = New Label With {.Caption = "Failure Code: *"}
            Me.FailureCodeTextBox_Label.ControlPermissions.SecurityGroup = "Failure Categories"
            ' The four check boxes follow the same pattern as the text boxes but set no IsRequired
            ' or MaxLength.
            Me.IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
            Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            Me.IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
            Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.IsInvoiceAsMajorRepairCheckBox = New CheckBox With {.Name = "IsInvoiceAsMajorRepairCheckBox", .Height = 23}
            Me.IsInvoiceAsMajorRepairCheckBox.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.IsInvoiceAsMajorRepairCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            Me.IsInvoiceAsMajorRepairCheckBox_Label = New Label With {.Caption = "Invoice as Major Repair?:"}
            Me.IsInvoiceAsMajorRepairCheckBox_Label.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.IsInvoiceAsPaintRepairBossCheckBox = New CheckBox With {.Name = "IsInvoiceAsPaintRepairBossCheckBox", .Height = 23}
            Me.IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            Me.IsInvoiceAsPaintRepairBossCheckBox_Label = New Label With {.Caption = "Invoice as Paint Repair (Boss)?:"}
            Me.IsInvoiceAsPaintRepairBossCheckBox_Label.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.IsInvoiceAsPaintRepairCannisterCheckBox = New CheckBox With {.Name = "IsInvoiceAsPaintRepairCannisterCheckBox", .Height = 23}
            Me.IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            Me.IsInvoiceAsPaintRepairCannisterCheckBox_Label = New Label With {.Caption = "Invoice as Paint Repair (Cannister)?:"}
            Me.IsInvoiceAsPaintRepairCannisterCheckBox_Label.ControlPermissions.SecurityGroup = "Failure Categories"
        End Sub


        ''' <summary>
        ''' Set once from the constructor argument; ReadOnly prevents reassignment after
        ''' construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        ''' <summary>
        ''' Not created by the constructor, so it is Nothing until a caller assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Every new instance starts with 4358; the property is nullable and settable, so a caller
        ''' may replace or clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4358

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

        ''' <summary>
        ''' These three nullable values are never set here and start as Nothing.
        ''' </summary>
        Public Property FailureCategoryID As Integer?
        Public Property ServiceItemTypeID As Integer?
        Public Property IsCleaningCheck As Boolean?

        ''' <summary>
        ''' Each input control has a matching _Label property; the constructor fills both members of
        ''' every pair.
        ''' </summary>
        Public Property FailureCategoryDescTextBox_Label As Label
        Public Property FailureCategoryDescTextBox As NonMaskedTextBox
        Public Property FailureCategoryNameTextBox_Label As Label
        Public Property FailureCategoryNameTextBox As NonMaskedTextBox
        Public Property FailureCodeTextBox_Label As Label
        Public Property FailureCodeTextBox As NonMaskedTextBox
        Public Property IsActiveCheckBox_Label As Label
        Public Property IsActiveCheckBox As CheckBox
        Public Property IsInvoiceAsMajorRepairCheckBox_Label As Label
        Public Property IsInvoiceAsMajorRepairCheckBox As CheckBox
        Public Property IsInvoiceAsPaintRepairBossCheckBox_Label As Label
        Public Property IsInvoiceAsPaintRepairBossCheckBox As CheckBox
        Public Property IsInvoiceAsPaintRepairCannisterCheckBox_Label As Label
        Public Property IsInvoiceAsPaintRepairCannisterCheckBox As CheckBox

    End Class

End Namespace
