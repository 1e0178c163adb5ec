Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Login_TwoFactorValidate.Editor

    ''' <summary>
    ''' Controls of the access code entry. No control has a security group, since nobody is logged
    ''' in yet.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

#Region "Fixed   - CreateFields() Class Properties"

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property AppScreenID As Integer? = Nothing

        ''' <summary>
        ''' Wired by Controller and also reached from KeyDown's Alt+L and Alt+C. MainSaveButton is
        ''' the dialog's AcceptButton as well.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Filled by DataBinder.RefreshControls from SpawnParameters. Main_Save reads the username,
        ''' password and service address from it.
        ''' </summary>
        Public Property LoginCredentials As GALROREN.Main.Models.LoginCredentials
        ''' <summary>
        ''' Chooses the subtitle text and is passed to the security web service together with the
        ''' code.
        ''' </summary>
        Public Property TwoFactorTypeID As Integer?

        ''' <summary>
        ''' The security web service's answer to the login with the access code. Read by MainForm.
        ''' </summary>
        Public Property VerifyLoginResult As SecurityHelper.VerifyLoginResult

#End Region

#Region "Dynamic - CreateFields() Class Properties"

        ''' <summary>
        ''' Built in the constructor and placed two per row by View.GetMainPanel, label first and
        ''' then its control.
        ''' </summary>
        Public Property AccessCodeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AccessCodeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property IsTrustDeviceCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsTrustDeviceCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

#End Region

#Region "Constructors"

        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_TwoFactorValidate.Editor.Configuration)
            _cfg = configuration

            ' HeaderPanelSubTitleLabel gets no caption here; DataBinder.RefreshControls sets it
            ' from the two-factor type.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Two Factor Authentication", .ForeColor = Drawing.Color.White, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)}
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.Yellow, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12)}
            ' The 29 button height fits View's 40 high button row with its 10 top padding (29 + 10
            ' = 39).
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "LoginButton", .Caption = "&Log In", .Height = 29, .DefaultTabStop = False}

            ' The text box and check box are 23 high. With the 6 bottom padding of their View
            ' cells they fill the 29 high rows (23 + 6 = 29).
            AccessCodeTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AccessCodeTextBox", .Height = 23}
            AccessCodeTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Access Code:"}
            IsTrustDeviceCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsTrustDeviceCheckBox", .Height = 23}
            ' This caption stays when the first login gave no TwoFactorExpiryDays; otherwise
            ' RefreshControls replaces it.
            IsTrustDeviceCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Trust this Device?:"}

        End Sub

#End Region

    End Class

End Namespace
