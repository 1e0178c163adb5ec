Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Login_TwoFactor.Editor

    ''' <summary>
    ''' Controls of the two factor method choice. No control has a security group, since nobody is
    ''' logged in yet.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration these controls belong to, stored once by the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Fixed   - CreateFields() Class Properties"

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property AppScreenID As Integer? = Nothing

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' DataBinder.RefreshControls copies both in from SpawnParameters. Main_Save reads the user
        ''' ID, web service URL and masked email from them.
        ''' </summary>
        Public Property LoginCredentials As GALROREN.Main.Models.LoginCredentials
        Public Property VerifyLoginResult As SecurityHelper.VerifyLoginResult

        ''' <summary>
        ''' 1 = an access code emailed to the user, 2 = the authenticator app. Read by MainForm.
        ''' </summary>
        Public Property TwoFactorTypeID As Integer?

#End Region

#Region "Dynamic - CreateFields() Class Properties"

        Public Property TwoFactorTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' RefreshControls fills it with the two method rows and selects the service's default. It
        ''' is also the default InitialControl. TwoFactorTypeID stays Nothing until Main_Save copies
        ''' this box's selection into it.
        ''' </summary>
        Public Property TwoFactorTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Builds every control before Configuration creates DataBinder and View, which read them
        ''' through _cfg.Fields.
        ''' </summary>
        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_TwoFactor.Editor.Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Two Factor Authentication", .ForeColor = Drawing.Color.White, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)}
            ' Has no caption at construction; RefreshControls sets it to the setup notice or to
            ' Nothing.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.Yellow, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12)}
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Its ButtonControl is what ShowScreen sets as the dialog's AcceptButton.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "ContinueButton", .Caption = "C&ontinue", .Height = 29, .DefaultTabStop = False}

            ' 23 high so that, with the 6 bottom padding of its cell, it fills the 29-high row in
            ' GetMainPanel.
            TwoFactorTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TwoFactorTypeIDComboBox", .Height = 23}
            TwoFactorTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Access Code By:"}

        End Sub

#End Region

    End Class

End Namespace
