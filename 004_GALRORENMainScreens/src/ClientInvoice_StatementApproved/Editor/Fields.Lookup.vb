' Builds every control of the statement approval editor in the Fields constructor: the two header
' labels, the Close, Save and Clear buttons, and three required inputs plus a file list box, each
' with its caption label. The passed configuration goes into the read-only _cfg field declared in
' the other part of Fields. All buttons except Close, and all inputs and labels, are put in the
' "Client Invoices" security group. Only the four input controls also get PermissionType.Invisible
' as their design permission type.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Security

Namespace ClientInvoice_StatementApproved.Editor
Partial Public Class Fields

    ''' <summary>
    ''' Until this constructor runs, the control properties have no initializer and are Nothing, so
    ''' an instance must be built through it before any control is read.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Panel Header Labels
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Statement Approval"}
        ' Unlike the title, no caption is set for the subtitle here, so it starts blank.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

        ' Setup Cancel Button
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With
            {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}

        'Setup Save Button
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With
            {.Height = 29, .IsDataAction = True, .Caption = "&Save", .DefaultTabStop = False}
        ' The Close button above gets no security group in this constructor; Save does, and it is
        ' also marked as a data action.
        MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"

        ' Setup Clear ListBox build button
        Main_ClearListBoxButton = New RalnoRo.WinForms.Controls.Buttons.Button With
            {.Height = 23, .Caption = "Cle&ar", .Name = "ClearListBox", .IsDataAction = False}
        ' Clear sits in the same security group as Save but has IsDataAction False, and it is 23
        ' high rather than 29.
        Main_ClearListBoxButton.ControlPermissions.SecurityGroup = "Client Invoices"


        ApprovalMethodIDComboBox = New ComboBox With {.Name = "ApprovalMethodIDComboBox", .IsRequired = True, .Height = 23}
        ApprovalMethodIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
        ApprovalMethodIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Invisible
        ' The trailing asterisk in the caption matches IsRequired True on the combo box; the other
        ' two required inputs follow the same pairing.
        ApprovalMethodIDComboBox_Label = New Label With {.Caption = "Approval Method: *"}
        ApprovalMethodIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

        ' Although MaxLength allows 250000 characters and IsMultiLine is on, the starting height
        ' is one row of 23, like the combo boxes.
        ApprovalNotesTextBox = New NonMaskedTextBox With {.Name = "ApprovalNotesTextBox", .IsRequired = True, .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
        ApprovalNotesTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
        ApprovalNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Invisible
        ApprovalNotesTextBox_Label = New Label With {.Caption = "Approval Notes: *"}
        ApprovalNotesTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

        ' FullAccessBackColor is an opaque colour (alpha 255, RGB 252, 245, 229). This list box is
        ' not marked required, and its label carries no asterisk.
        FileListBox = New ListBox With {.Name = "FileListBox", .FullAccessBackColor = System.Drawing.Color.FromArgb(255, 252, 245, 229), .Height = 23}
        FileListBox.ControlPermissions.SecurityGroup = "Client Invoices"
        FileListBox.ControlPermissions.DesignPermissionType = PermissionType.Invisible
        FileListBox_Label = New Label With {.Caption = "Drag-and-drop Email to upload:"}
        FileListBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

        ' The contact combo box uses the same pattern as the approval method one: required, in the
        ' security group, and Invisible as its design permission type.
        StatementApprovedByContactIDComboBox = New ComboBox With {.Name = "StatementApprovedByContactIDComboBox", .IsRequired = True, .Height = 23}
        StatementApprovedByContactIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
        StatementApprovedByContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Invisible
        StatementApprovedByContactIDComboBox_Label = New Label With {.Caption = "Statement Approved By: *"}
        StatementApprovedByContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

    End Sub

End Class
End Namespace
