' Wires the editor's button clicks, combo-box selection changes, notes text changes and file-list
' drag-drop to the matching BusinessLogic handlers, all at construction. It reads config.Fields
' and config.BusinessLogic, so both must exist before this constructor runs, as
' Configuration.Initialise ensures.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace ClientInvoice_StatementApproved.Editor

Public Class Controller

    ''' <summary>
    ''' Handlers are added and never removed here, so a second Controller built on the same Fields
    ''' would attach every handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config

            'MainSaveButton
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            'MainCancelButton
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            'Main_ClearListBoxButton
            AddHandler .Fields.Main_ClearListBoxButton.Click, AddressOf .BusinessLogic.Main_ClearListBoxButton_Click

            'ApprovalMethodIDComboBox
            AddHandler .Fields.ApprovalMethodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ApprovalMethodIDComboBox_SelectedValueChanged

            'ApprovalNotesTextBox
            AddHandler .Fields.ApprovalNotesTextBox.TextChanged, AddressOf .BusinessLogic.ApprovalNotesTextBox_TextChanged

            'FileListBox
            AddHandler .Fields.FileListBox.DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop

            'StatementApprovedByContactIDComboBox
            AddHandler .Fields.StatementApprovedByContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StatementApprovedByContactIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class

End Namespace
