' Builds the editor's header, button and input controls once, in the constructor, and exposes them
' as properties for other code to place and bind. The input controls, their labels and the Save
' and Delete buttons all carry the same security group name. The two ID properties and IsComplete
' hold the record's state next to the controls and start as Nothing until a caller assigns them.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports System.Drawing

Namespace DispatchOrderAssetType.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Configuration passed to the constructor; ReadOnly, so it is set once here and cannot be
        ''' replaced afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Header Panel Fields "

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Screen identifier; defaults to 5640 and, being nullable, can be cleared to Nothing by a
        ''' caller.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5640

#End Region

#Region " Button Panel Fields "

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

#End Region

#Region " Screen Fields "

        ''' <summary>
        ''' Both IDs start as Nothing; Integer? keeps "not assigned" apart from a real value of 0.
        ''' </summary>
        Public Property DispatchOrderAssetTypeID As Integer? = Nothing
        Public Property DispatchOrderID As Integer? = Nothing

#End Region

#Region " Screen Layout Fields "

        ''' <summary>
        ''' Three-state flag: Nothing stays distinct from both True and False.
        ''' </summary>
        Public Property IsComplete As Boolean? = Nothing

        Public Property AssetTypeIDComboBox_Label As Label
        Public Property AssetTypeIDComboBox As ComboBox
        Public Property MaxAssetCountTextBox_Label As Label
        Public Property MaxAssetCountTextBox As MaskedNumericTextBox(Of Integer)
        Public Property AssetModelIDComboBox_Label As Label
        Public Property AssetModelIDComboBox As ComboBox

#End Region

        ''' <summary>
        ''' Every control is created here, so the control properties are filled as soon as the
        ''' object exists, except HeaderPanelUserInfoLabel, which this constructor does not assign.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

#Region " Header Panel Controls "

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Asset Type / Model"}

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow}

#End Region

#Region " Button Panel Controls "

            ' Close is the only button given no security group and no IsDataAction flag, unlike
            ' Save and Delete below.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False}

            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False}

            MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"

            MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False}

            MainDeleteButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"

#End Region

#Region " Screen Layout Controls "

            ' Marked required; its label caption ends with an asterisk to match, as does the
            ' max-count label.
            AssetTypeIDComboBox = New ComboBox With {
                .Name = "AssetTypeIDComboBox",
                .IsRequired = True,
                .Height = 23}
            AssetTypeIDComboBox.ControlPermissions.SecurityGroup = "Dispatch Order Detail"
            ' Design permission set to Read, the same setting used on the other two input
            ' controls.
            AssetTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            AssetTypeIDComboBox_Label = New Label With {.Caption = "Asset Type: *"}
            AssetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Detail"



            ' Accepts whole numbers from 0 to 2,000,000,000, which stays below Integer.MaxValue
            ' (2,147,483,647), so the Of Integer type can hold the top value; "n0" shows group
            ' separators and no decimals, e.g. 1500 appears as 1,500 in an en-US culture.
            MaxAssetCountTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "MaxAssetCountTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 2000000000,
                .MaxLength = 9,
                .FormatString = "n0",
                .Height = 23}
            MaxAssetCountTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Detail"
            MaxAssetCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            MaxAssetCountTextBox_Label = New Label With {.Caption = "Max Assets: *"}
            MaxAssetCountTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Detail"


            ' Unlike the asset type combo, the model combo is not required, so its label carries
            ' no asterisk.
            AssetModelIDComboBox = New ComboBox With {
                .Name = "AssetModelIDComboBox",
                .Height = 23}
            AssetModelIDComboBox.ControlPermissions.SecurityGroup = "Dispatch Order Detail"
            AssetModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            AssetModelIDComboBox_Label = New Label With {.Caption = "Model:"}
            AssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Detail"



#End Region

        End Sub
    End Class
End Namespace
