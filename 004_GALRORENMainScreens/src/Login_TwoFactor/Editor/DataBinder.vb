Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Login_TwoFactor.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Names of the two DataTable columns; the same strings are handed to
        ''' TwoFactorTypeIDComboBox.Initialize along with the table.
        ''' </summary>
        Private Const TWOFACTORTYPEID As String = "TwoFactorTypeID"
        Private Const TWOFACTORTYPENAME As String = "TwoFactorTypeName"

        ''' <summary>
        ''' Cleared by the constructor, after RefreshControls loads the controls and after a
        ''' successful Main_Save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_TwoFactor.Editor.Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' The two ways to get an access code, numbered as SecurityHelper.ValidateTwoFactorAccessCode
        ''' numbers them: 1 an emailed code, 2 the authenticator app. The service's default is chosen.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                ' Both values come from SpawnParameters without a null check. A missing
                ' VerifyLoginResult makes the row captions below throw inside Refresh's Try, which
                ' then sets the abort.
                .LoginCredentials = _cfg.SpawnParameters.LoginCredentials
                .VerifyLoginResult = _cfg.SpawnParameters.VerifyLoginResult
                ' Cleared so that a choice from an earlier load does not survive; Main_Save fills
                ' it from the combo box.
                .TwoFactorTypeID = Nothing

                Dim twoFactorTypes As New DataTable
                twoFactorTypes.Columns.Add(TWOFACTORTYPEID, GetType(Integer))
                twoFactorTypes.Columns.Add(TWOFACTORTYPENAME, GetType(String))
                ' These row IDs are the values Main_Save compares against CInt of the
                ' TwoFactorType Email and AuthenticatorApp members.
                twoFactorTypes.Rows.Add(1, $"Email to {.VerifyLoginResult.MaskedEmailAddress}")
                twoFactorTypes.Rows.Add(2, $"{APSV.AuthenticatorAppName} App")
                .TwoFactorTypeIDComboBox.Initialize(twoFactorTypes, TWOFACTORTYPEID, TWOFACTORTYPENAME)

                ' Falls back to 1 when the service gives no default: a DefaultTwoFactorTypeID of
                ' Nothing selects row 1, and a value of 2 selects row 2.
                .TwoFactorTypeIDComboBox.SelectedValue = If(.VerifyLoginResult.DefaultTwoFactorTypeID, 1)

                ' Shows the setup notice only when that email has already been sent; otherwise the
                ' caption is set to Nothing.
                .HeaderPanelSubTitleLabel.Caption = If(.VerifyLoginResult.IsTwoFactorAuthenticatorEmailSent, $"An {APSV.AuthenticatorAppName} setup email has been sent", Nothing)

                WFSV.IsSuppressEvents = False

                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Messages are collected first and shown together in one box, joined by new lines. The
        ''' function returns True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim errorsFound As New List(Of String)()

            With _cfg.Fields

                ' With nothing selected, SelectedValue has no value, so the message is added and
                ' the save stops before Main_Save.
                If Not .TwoFactorTypeIDComboBox.SelectedValue.HasValue Then errorsFound.Add("Please select how to receive your Access Code")

                If errorsFound.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorsFound))
                End If

            End With

            Return (errorsFound.Count = 0)
        End Function

        ''' <summary>
        ''' For an emailed code, asks the security web service to send one now. For the authenticator app
        ''' while its set-up email has not been sent, asks the service for the set-up (the security job emails it).
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                .TwoFactorTypeID = .TwoFactorTypeIDComboBox.SelectedValue

                ' Main_PreSave has already ensured a value, so these comparisons never meet a
                ' Nothing TwoFactorTypeID.
                If .TwoFactorTypeID = CInt(Common.DAL.Constants.Enums.TwoFactorType.Email) Then
                    Dim result = SecurityHelper.TwoFactorAccessCodeRequest(.VerifyLoginResult.DBUserID, .LoginCredentials.SecurityWebServiceURL)
                    ' On a critical error the message is shown and False leaves the dialog result
                    ' unchanged, though TwoFactorTypeID stays set to the choice.
                    If result.IsCriticalError Then
                        MessageBoxHelper.ShowOK(result.CriticalErrorMessage, True)
                        Return False
                    End If
                ' If the setup email was already sent, or the ID matches neither branch, no
                ' request is made and the method still returns True.
                ElseIf .TwoFactorTypeID = CInt(Common.DAL.Constants.Enums.TwoFactorType.AuthenticatorApp) AndAlso Not .VerifyLoginResult.IsTwoFactorAuthenticatorEmailSent Then
                    Dim result = SecurityHelper.TwoFactorAuthenticatorRequest(.VerifyLoginResult.DBUserID, .LoginCredentials.SecurityWebServiceURL)
                    If result.IsCriticalError Then
                        MessageBoxHelper.ShowOK(result.CriticalErrorMessage, True)
                        Return False
                    End If
                    MessageBoxHelper.ShowOK($"The {APSV.AuthenticatorAppName} App has not been set up. A setup email is being sent to {.VerifyLoginResult.MaskedEmailAddress}: add the account in the app from its QR code, then enter the app's Access Code.")
                End If

                IsDirty = False
                Return True
            End With
        End Function

    End Class

End Namespace
