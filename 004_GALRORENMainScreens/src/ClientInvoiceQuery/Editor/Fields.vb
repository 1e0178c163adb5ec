' Defines the controls and context values for the client invoice query editor screen. The
' constructor keeps the configuration, then builds the header labels, the Close and Save buttons,
' and four input controls, each with its own caption label. The Save button, every input and every
' input label get the "Client Invoices" security group, and each input is also given the Hide
' design permission type. The nullable ID and flag properties start as Nothing, so "not yet set"
' stays distinct from 0 or False until the screen fills them.
Namespace ClientInvoiceQuery.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Set once from the constructor argument and read-only afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed, while the subtitle below is created without a caption and is
        ' left empty here.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Statement Query"}

        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow}

        ' Unlike the Save button, this button gets no security group, so permission settings are
        ' not attached to it here.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False}


        ' IsDataAction is set only on Save, which sets it apart from the Close button as the
        ' button that acts on data.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"
        ' IsRequired is True here and on QueryNotesTextBox, which matches the "*" in their label
        ' captions; the two Closed inputs carry neither.
        QueryByTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "QueryByTextTextBox",
            .IsRequired = True,
            .MaxLength = 100,
            .Height = 23}
        QueryByTextTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
        ' Each input gets Hide as its design permission type, while its label gets only the
        ' security group.
        QueryByTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        QueryByTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Query By: *"}
        QueryByTextTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
        ' SCREENDATA holds a cache item under the matching name, and its validity is checked
        ' against the DBUser_SimpleList cache.
        QueryClosedByUIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "QueryClosedByUIDComboBox",
            .Height = 23}
        QueryClosedByUIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
        QueryClosedByUIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        QueryClosedByUIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Closed By:"}
        QueryClosedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
        ' Both notes boxes allow up to 250000 characters and are multi-line, but start at the same
        ' 23-pixel height as the single-line controls.
        QueryClosedNotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "QueryClosedNotesTextBox",
            .MaxLength = 250000,
            .IsMultiLine = True,
            .Height = 23}
        QueryClosedNotesTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
        QueryClosedNotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        QueryClosedNotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Resolution Details:"}
        QueryClosedNotesTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
        QueryNotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "QueryNotesTextBox",
            .IsRequired = True,
            .MaxLength = 250000,
            .IsMultiLine = True,
            .Height = 23}
        QueryNotesTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
        QueryNotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        QueryNotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Query Details: *"}
        QueryNotesTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
    End Sub

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Unlike the other nullable properties, this one starts with a value instead of Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 6056
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These context values start as Nothing and are filled in by code outside this class.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing

    Public Property ClientInvoiceID As Integer? = Nothing
    Public Property ClientInvoiceQueryID As Integer? = Nothing
    Public Property HasDebitOrCreditLine As Boolean? = Nothing
    Public Property IsClosed As Boolean? = Nothing
    Public Property StatementVersionNo As Integer? = Nothing
    Public Property QueryByTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property QueryByTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property QueryClosedByUIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property QueryClosedByUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property QueryClosedNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property QueryClosedNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property QueryNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property QueryNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

End Class

End Namespace
