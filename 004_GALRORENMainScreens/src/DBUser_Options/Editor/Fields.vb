' Holds the control objects and key value for the user options editor and builds them in the
' constructor. DataBinder reads and writes these members: RefreshControls seeds DBUserID from the
' spawn parameters and fills the location combo and the two checkboxes from cached data. Main_Save
' passes all four values to the data layer and stores the returned key back in DBUserID. Every
' input control and label is created with the same security group, and only the three input
' controls get a ReadWrite design permission.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces

Namespace DBUser_Options.Editor

    Public Class Fields
        Implements IFields

        'code interface
        Private ReadOnly _cfg As Configuration

#Region "Global Control Properties"

#End Region

#Region "Fixed   - CreateFields() Class Properties"

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property AppScreenID As Integer? = 4142 'APPSCREEN.Fields.APPSCREENID

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Nothing means no options row is loaded, so LoadScreenData clears the cached row and
        ''' RefreshControls skips reading fields from it. After a successful Main_Save it holds the
        ''' procedure's return value, so the next refresh or save works on that row.
        ''' </summary>
        Public Property DBUserID As Integer? = Nothing

#End Region

#Region "Dynamic - CreateFields() Class Properties"

        Public Property DefaultLocationIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DefaultLocationIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property IsAutoCollapseFilterPanelCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsAutoCollapseFilterPanelCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsAutoCollapseLeftMenuCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsAutoCollapseLeftMenuCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

#End Region

#Region "Constructors"

        Sub New(ByVal configuration As GALROREN.Main.Screens.DBUser_Options.Editor.Configuration)
            'link to the command line paramater configuration
            _cfg = configuration

            'Programming Notes: 032913 - All design time primary keys should be implemented as strings.

            'fixed screen header and footer manadatory controls
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "User Options", .ForeColor = Drawing.Color.White, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)}
            ' Created without a caption, unlike the title label, so it has no text at
            ' construction.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.Yellow, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12)}
            ' Both footer buttons set DefaultTabStop to False, and the close button's control Name
            ' is CancelButton rather than its property name.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"

            'screen specific field controls - PANEL REFERENCES ARE IGNORED FOR PANEL CONTROL GENERATION
            DefaultLocationIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DefaultLocationIDComboBox", .Height = 23}
            ' DataBinder binds this combo to the Location list with LOCATIONID as the value and
            ' LOCATIONNAME as the text, so SelectedValue is a location ID or Nothing, and that
            ' value goes to the save call as the default location.
            DefaultLocationIDComboBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            DefaultLocationIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            DefaultLocationIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Default Location:"}
            DefaultLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
            ' Its IsChecked value is saved as the filter-panel flag. RefreshControls loads it from
            ' the cached row when DBUserID is set and forces it to False when there is no key on
            ' the first load.
            IsAutoCollapseFilterPanelCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsAutoCollapseFilterPanelCheckBox", .Height = 23}
            IsAutoCollapseFilterPanelCheckBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            IsAutoCollapseFilterPanelCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            IsAutoCollapseFilterPanelCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Auto-Collapse Filter Panel?:"}
            IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
            IsAutoCollapseLeftMenuCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsAutoCollapseLeftMenuCheckBox", .Height = 23}
            IsAutoCollapseLeftMenuCheckBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            IsAutoCollapseLeftMenuCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            IsAutoCollapseLeftMenuCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Auto-Collapse Menu?:"}
            IsAutoCollapseLeftMenuCheckBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        End Sub

#End Region

    End Class

End Namespace
