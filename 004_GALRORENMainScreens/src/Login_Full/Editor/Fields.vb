Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Login_Full.Editor

    ''' <summary>
    ''' Controls of the full login: database server, database, security web service, user name and
    ''' password. No control has a security group, since nobody is logged in yet.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

#Region "Fixed   - CreateFields() Class Properties"

        ''' <summary>
        ''' Header labels shown in the View's header panel; the constructor creates only the title
        ''' and subtitle.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Stays Nothing; no screen id is given to the login.
        ''' </summary>
        Public Property AppScreenID As Integer? = Nothing

        ''' <summary>
        ''' The save button is the Log In button: Controller wires its Click to
        ''' MainSaveButton_Click, which validates and then logs in.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Filled in by the login and read by MainForm once the dialog closes with OK.
        ''' </summary>
        Public Property LoginCredentials As GALROREN.Main.Models.LoginCredentials
        ''' <summary>
        ''' Main_Save sets this to the security service's answer and RefreshControls clears it, so
        ''' it holds a result only after a login attempt.
        ''' </summary>
        Public Property VerifyLoginResult As SecurityHelper.VerifyLoginResult

#End Region

#Region "Dynamic - CreateFields() Class Properties"

        Public Property ServerTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServerTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property DatabaseTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DatabaseTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property SecurityWebServiceURLTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SecurityWebServiceURLTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property UserNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property UserNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property PasswordTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PasswordTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates every control up front. View places them and DataBinder fills and reads them, so
        ''' these properties must exist before either one runs.
        ''' </summary>
        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_Full.Editor.Configuration)
            _cfg = configuration

            ' The title is white at size 14 and the subtitle yellow at 12, showing the
            ' application's display name from APSV.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Log In", .ForeColor = Drawing.Color.White, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)}
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = APSV.AppDisplayName, .ForeColor = Drawing.Color.Yellow, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12)}
            ' Height 29 fits the 40-high button row in View: its cells are padded 10 at the top,
            ' which leaves 30.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Named LoginButton, although it is held in MainSaveButton.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "LoginButton", .Caption = "&Log In", .Height = 29, .DefaultTabStop = False}

            ' Each text box is 23 high, which is exactly what the 29-high rows in View leave after
            ' their 6 of bottom padding.
            ServerTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ServerTextBox", .Height = 23}
            ServerTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Database Server:"}
            DatabaseTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DatabaseTextBox", .Height = 23}
            DatabaseTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Database:"}
            SecurityWebServiceURLTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SecurityWebServiceURLTextBox", .Height = 23}
            SecurityWebServiceURLTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Security Service:"}
            UserNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .Height = 23}
            UserNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "User Name:"}
            ' IsPassword masks the typed characters. DataBinder clears this box on every refresh
            ' and after a refused login.
            PasswordTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PasswordTextBox", .IsPassword = True, .Height = 23}
            PasswordTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Password:"}

        End Sub

#End Region

    End Class

End Namespace
