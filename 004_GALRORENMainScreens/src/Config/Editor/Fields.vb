Imports RalnoRo

Namespace Config.Editor

    ''' <summary>
    ''' Holds the options screen's controls: the three Config values the Config Save takes (current
    ''' date and time, test email address, website offline) with their labels, and Cancel and Save.
    ''' Written after Manufacturer.List's and AssetServiceItem_Notes.Editor's fields.
    ''' </summary>
    Public Class Fields
        Implements WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Property AppScreenID As Integer?

        ''' <summary>
        ''' The title gets a fixed caption that matches ScreenTitle. The yellow subtitle gets no
        ''' caption here.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Nothing until RefreshControls reads the row's CONFIGID. Save sends whatever value is
        ''' held here.
        ''' </summary>
        Public Property ConfigID As Integer? = Nothing

        ''' <summary>
        ''' Each value control has a matching _Label. ApplyInitialPermissions applies the same
        ''' security group to both, so a label follows its control's permission.
        ''' </summary>
        Public Property CurrentDateTimeDateTimePicker_Label As WinForms.Controls.Labels.Label
        Public Property CurrentDateTimeDateTimePicker As WinForms.Controls.DateTimePickers.DateTimePicker
        Public Property TestEmailAddressTextBox_Label As WinForms.Controls.Labels.Label
        Public Property TestEmailAddressTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsWebsiteOfflineCheckBox_Label As WinForms.Controls.Labels.Label
        Public Property IsWebsiteOfflineCheckBox As WinForms.Controls.CheckBoxes.CheckBox

        ''' <summary>
        ''' The "&amp;" in each caption marks the Alt letter. BusinessLogic.KeyDown also handles
        ''' Alt+C and Alt+S itself, but only when the button's permission is Enabled.
        ''' </summary>
        Public Property MainCancelButton As WinForms.Controls.Buttons.Button
        Public Property MainSaveButton As WinForms.Controls.Buttons.Button

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .Caption = "MI Smart Tech Options"
            }
            HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = Color.Yellow
            }

            CurrentDateTimeDateTimePicker_Label = New WinForms.Controls.Labels.Label With {.Caption = "Current Date/Time:"}
            ' HasTime lets the picker edit the time of day as well as the date. RefreshControls
            ' fills it from a Date? that may be Nothing.
            CurrentDateTimeDateTimePicker = New WinForms.Controls.DateTimePickers.DateTimePicker With {
                .Name = "CurrentDateTimeDateTimePicker",
                .HasTime = True,
                .Height = 23
            }
            TestEmailAddressTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Test Email Address:"}
            ' Save reads the text box Value through CStr before passing it to the Config Save.
            TestEmailAddressTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "TestEmailAddressTextBox",
                .Height = 23
            }
            IsWebsiteOfflineCheckBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Website Offline?:"}
            ' IsChecked is read through GetValueOrDefault in both load and save, so an unset state
            ' counts as False.
            IsWebsiteOfflineCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {
                .Name = "IsWebsiteOfflineCheckBox",
                .Height = 23
            }

            ' The Name must stay "CancelButton" for IsCancelButtonActive.
            MainCancelButton = New WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save has no Name, unlike Cancel. Nothing in this screen looks Save up by name.
            MainSaveButton = New WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Every editable control and Save fall under "Data Admin", the group the menu item and
            ' Initialise check. Cancel has no group, so it stays available.
            CurrentDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Data Admin"
            CurrentDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Data Admin"
            TestEmailAddressTextBox.ControlPermissions.SecurityGroup = "Data Admin"
            TestEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
            IsWebsiteOfflineCheckBox.ControlPermissions.SecurityGroup = "Data Admin"
            IsWebsiteOfflineCheckBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
            ' Besides this group, RefreshControlPermissions gives Save a modal permission that is
            ' Enabled only while dirty. Clicks and Alt+S act only when the current permission is
            ' Enabled.
            MainSaveButton.ControlPermissions.SecurityGroup = "Data Admin"
        End Sub

    End Class
End Namespace
