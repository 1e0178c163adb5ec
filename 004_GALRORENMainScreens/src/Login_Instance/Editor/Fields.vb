Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Login_Instance.Editor

    ''' <summary>
    ''' Controls of the start login: the system to log in to, the user name and the password. No
    ''' control has a security group, since nobody is logged in yet.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration this set of controls was built for, stored once by the constructor and
        ''' never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Fixed   - CreateFields() Class Properties"

        ''' <summary>
        ''' View.CreateScreen places the title and subtitle in the two 32-high rows of the 88-high
        ''' header section, with the title above the subtitle.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property AppScreenID As Integer? = Nothing

        ''' <summary>
        ''' View puts these two at the right end of the button row, Cancel before Log In, each in a
        ''' 100-wide cell.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Filled in by the login and read by MainForm once the dialog closes with OK.
        ''' </summary>
        Public Property LoginCredentials As GALROREN.Main.Models.LoginCredentials
        ''' <summary>
        ''' The two factor screen takes the same result type through its spawn parameters and reads
        ''' DBUserID, MaskedEmailAddress, DefaultTwoFactorTypeID and
        ''' IsTwoFactorAuthenticatorEmailSent from it.
        ''' </summary>
        Public Property VerifyLoginResult As SecurityHelper.VerifyLoginResult

#End Region

#Region "Dynamic - CreateFields() Class Properties"

        ''' <summary>
        ''' This is the only control whose Name comes from a constant, MAIN_PASSWORDRESETBUTTON,
        ''' rather than a literal. View gives it the 130-wide cell at the left of the button row.
        ''' </summary>
        Public Property PasswordResetButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property AppInstanceComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AppInstanceComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property UserNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property UserNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property PasswordTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PasswordTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Every control is created before any layout is built. View reads them all through
        ''' _cfg.Fields, so this object must exist before View.CreateScreen runs.
        ''' </summary>
        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_Instance.Editor.Configuration)
            _cfg = configuration

            ' The white and yellow text sits on the header column, whose BackColor View sets from
            ' MAINFORMSV.ApplicationColor.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Log In", .ForeColor = Drawing.Color.White, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)}
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = APSV.AppDisplayName, .ForeColor = Drawing.Color.Yellow, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12)}
            ' All three buttons are 29 high. View's 40-high button row has a top padding of 10,
            ' which leaves 30 for them.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "LoginButton", .Caption = "&Log In", .Height = 29, .DefaultTabStop = False}
            PasswordResetButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = MAIN_PASSWORDRESETBUTTON, .Caption = "&Reset Password", .Height = 29, .DefaultTabStop = False}

            ' Input controls are 23 high because each 29-high row in GetMainPanel keeps a bottom
            ' padding of 6: 23 + 6 = 29.
            AppInstanceComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AppInstanceComboBox", .Height = 23}
            AppInstanceComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "System:"}
            UserNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .Height = 23}
            UserNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "User Name:"}
            ' Both text boxes are the same NonMaskedTextBox type; only IsPassword sets the
            ' password box apart.
            PasswordTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PasswordTextBox", .IsPassword = True, .Height = 23}
            PasswordTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Password:"}

        End Sub

#End Region

    End Class

End Namespace
