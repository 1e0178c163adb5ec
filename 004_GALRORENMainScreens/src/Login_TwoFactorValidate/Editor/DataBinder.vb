Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Login_TwoFactorValidate.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared on construction, after a refresh and after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_TwoFactorValidate.Editor.Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Events are suppressed while values are set, so control change handlers do not
                ' fire on the filled-in values. They are turned back on before IsDirty is reset.
                WFSV.IsSuppressEvents = True

                ' The spawn values are copied into Fields, where Main_Save and MainForm.Login read
                ' them.
                .LoginCredentials = _cfg.SpawnParameters.LoginCredentials
                .TwoFactorTypeID = _cfg.SpawnParameters.TwoFactorTypeID
                .VerifyLoginResult = _cfg.SpawnParameters.VerifyLoginResult

                ' An authenticator app type gets the app's name; any other type gets the masked
                ' email address that the first login returned.
                .HeaderPanelSubTitleLabel.Caption = If(.TwoFactorTypeID = CInt(Common.DAL.Constants.Enums.TwoFactorType.AuthenticatorApp), $"Enter the code shown in your {APSV.AuthenticatorAppName} App", $"Enter the code emailed to {.VerifyLoginResult.MaskedEmailAddress}")
                ' With TwoFactorExpiryDays of 30 the label reads "Trust for 30 days?:". Without a
                ' value it keeps the caption that Fields gave it.
                If .VerifyLoginResult.TwoFactorExpiryDays.HasValue Then .IsTrustDeviceCheckBox_Label.Caption = $"Trust for {.VerifyLoginResult.TwoFactorExpiryDays} days?:"

                .AccessCodeTextBox.Value = Nothing
                .IsTrustDeviceCheckBox.IsChecked = False

                WFSV.IsSuppressEvents = False

                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Function Main_PreSave() As Boolean
            Dim errorsFound As New List(Of String)()

            With _cfg.Fields

                ' CStr of an unset value gives Nothing, and whitespace counts as empty, so " "
                ' fails here too. All errors are collected and shown together in one message.
                If String.IsNullOrWhiteSpace(CStr(.AccessCodeTextBox.Value)) Then errorsFound.Add("Please enter the Access Code")

                If errorsFound.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorsFound))
                End If

            End With

            Return (errorsFound.Count = 0)
        End Function

        ''' <summary>
        ''' Logs in again with the access code. A refused code shows the service's message and
        ''' leaves the dialog open.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' The code is non-blank here because Main_PreSave ran first, so Trim has a value.
                ' An unset check box counts as not trusted.
                Dim result = SecurityHelper.VerifyLogin(.LoginCredentials.FullUsername, .LoginCredentials.Password, Environment.MachineName, .LoginCredentials.SecurityWebServiceURL,
                                                        .TwoFactorTypeID, CStr(.AccessCodeTextBox.Value).Trim, .IsTrustDeviceCheckBox.IsChecked.GetValueOrDefault)

                ' A result that still asks for an access code is also treated as a refusal. When
                ' ErrorMessage is Nothing, the default text is shown.
                If Not result.Success OrElse result.IsTwoFactorAccessCodeRequired Then
                    MessageBoxHelper.ShowOK(If(result.ErrorMessage, "The Access Code is incorrect"), True)
                    .AccessCodeTextBox.Value = Nothing
                    _cfg.InitialControl = .AccessCodeTextBox
                    _cfg.SelectInitialControl()
                    Return False
                End If

                ' Replaces the first login's result, so MainForm.Login starts the session from
                ' this one.
                .VerifyLoginResult = result
                IsDirty = False
                Return True
            End With
        End Function

    End Class

End Namespace
