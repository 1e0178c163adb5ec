' Builds and exposes the controls of the contract assignment editor screen through the IFields
' interface. The constructor creates every control once: two header labels, Close, Save and Delete
' buttons, and six input controls. Each input is paired with a caption label, and both get the
' "Service Contracts" security group. The input controls also get a design permission type, while
' their labels do not. Public properties hand these controls to whatever consumes IFields. Four
' nullable ID properties and a default screen ID sit beside them as plain values with no control
' behind them.
Option Strict On
Namespace ServiceContractAssignment.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Constructors"
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The AppScreenID initializer has already run when this body starts, so the constructor only
    ''' builds controls and stores the configuration.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title gets a fixed caption with a size 14 white font. The subtitle gets a size 12
        ' yellow font and no caption, so it starts empty.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Contract Assignment"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

        ' Close is the only button given a Name. It gets neither IsDataAction nor a SecurityGroup,
        ' unlike Save and Delete below.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29, .DefaultTabStop = False}
        ' Save and Delete are both flagged IsDataAction and placed in the "Service Contracts"
        ' group. All three buttons share a height of 29 and DefaultTabStop False.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"
        MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Service Contracts"

        ' Every input below follows the same pattern. Its Name matches its property name, its
        ' height is 23, and it gets the security group plus a DesignPermissionType. Its caption
        ' label gets the same group but no DesignPermissionType.
        IsInclUnknownManufactureYearCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
            .Name = "IsInclUnknownManufactureYearCheckBox",
            .Height = 23}
        IsInclUnknownManufactureYearCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsInclUnknownManufactureYearCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        IsInclUnknownManufactureYearCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Include Unknown Year of Manufacture?:"}
        IsInclUnknownManufactureYearCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ManufactureYearFromComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ManufactureYearFromComboBox",
            .Height = 23}
        ManufactureYearFromComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
        ManufactureYearFromComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        ManufactureYearFromComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Year of Manufacture From:"}
        ManufactureYearFromComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ManufactureYearToComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ManufactureYearToComboBox",
            .Height = 23}
        ManufactureYearToComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
        ManufactureYearToComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        ManufactureYearToComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Year of Manufacture To:"}
        ManufactureYearToComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        AssetModelIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "AssetModelIDComboBox",
            .Height = 23}
        AssetModelIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
        AssetModelIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        AssetModelIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Model:"}
        AssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ModelGroupIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ModelGroupIDComboBox",
            .Height = 23}
        ModelGroupIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
        ModelGroupIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        ModelGroupIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Model Group:"}
        ModelGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ' This is the only input built as a NonMaskedTextBox rather than a combo box or check box.
        ' It is also the only one given PermissionType.Invisible instead of PermissionType.Hide.
        ServiceContractNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ServiceContractNameTextBox",
            .Height = 23}
        ServiceContractNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
        ServiceContractNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
        ServiceContractNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Service Contract:"}
        ServiceContractNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ManufacturerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ManufacturerIDComboBox",
            .Height = 23}
        ManufacturerIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
        ManufacturerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        ManufacturerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Manufacturer:"}
        ManufacturerIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
    End Sub
#End Region

#Region "Form Default Properties"
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The constructor creates every other control in this region but not this one, so it is
    ''' Nothing on a fresh instance.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' This is a default set by the initializer before the constructor runs, and it stays settable
    ''' afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5540
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
#End Region
    ''' <summary>
    ''' These four nullable keys start as Nothing and have no control behind them. They share their
    ''' names with the ID properties of SpawnParameters.
    ''' </summary>
    Public Property AssetTypeID As Integer? = Nothing
    Public Property ClientID As Integer? = Nothing
    Public Property ServiceContractAssignmentID As Integer? = Nothing
    Public Property ServiceContractID As Integer? = Nothing


    ''' <summary>
    ''' The setters on these control properties allow a control to be swapped out. A replacement
    ''' would not carry the security group or permission type that the constructor applied.
    ''' </summary>
    Public Property IsInclUnknownManufactureYearCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsInclUnknownManufactureYearCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property ManufactureYearFromComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property ManufactureYearFromComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property ManufactureYearToComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property ManufactureYearToComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property AssetModelIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property AssetModelIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property ModelGroupIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property ModelGroupIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property ServiceContractNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ServiceContractNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property ManufacturerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property ManufacturerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
End Class
End Namespace
