' Declares the state held by the Fields class, which implements IFields. It holds the
' configuration, the header labels, the buttons, the input controls with their labels, and a set
' of nullable values about the invoice being edited. The constructor in the lookup part creates
' the controls, while the invoice values all start as Nothing.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Main.Screens.Classic.Editors
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports GALROREN.Common.Helpers.ClientInvoice
Imports GALROREN.Common

Namespace ClientInvoice_StatementApproved.Editor
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Property Declarations"

    ''' <summary>
    ''' ReadOnly, so only the constructor can assign it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    ''' <summary>
    ''' The constructor does not create this label, so it stays Nothing until something assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label
    ''' <summary>
    ''' This is the only property with a non-Nothing initializer, a fixed default of 6109.
    ''' </summary>
    Public Property AppScreenID As Int32? = 6109
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_ClearListBoxButton As Button

    ''' <summary>
    ''' These invoice values all start as Nothing; the nullable Booleans can therefore tell "not
    ''' set" apart from False.
    ''' </summary>
    Public Property ClientInvoiceID As Int32? = Nothing
    Public Property InvoiceRef As String = Nothing
    Public Property FileSubTypeID As Int32? = Nothing
    Public Property IsClientVisible As Boolean? = Nothing
    Public Property IsInvoice As Boolean? = Nothing
    Public Property IsStatement As Boolean? = Nothing
    Public Property ClientID As Int32? = Nothing

    Public Property ApprovalMethodIDComboBox_Label As Label
    Public Property ApprovalMethodIDComboBox As ComboBox
    Public Property ApprovalNotesTextBox_Label As Label
    Public Property ApprovalNotesTextBox As NonMaskedTextBox

    Public Property FileListBox_Label As Label
    Public Property FileListBox As ListBox

    Public Property StatementApprovedByContactIDComboBox_Label As Label
    Public Property StatementApprovedByContactIDComboBox As ComboBox

#End Region

End Class
End Namespace
