Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Login_Full.Editor

    ''' <summary>
    ''' Moves credentials between the spawn parameters and the five text boxes, validates what was
    ''' typed and runs the login check on save.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_Full.Editor.Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Events are suppressed while values are loaded, so the loading itself is not
                ' handled as user input.
                WFSV.IsSuppressEvents = True

                ' A LoginCredentials of Nothing would throw on the text box assignments below, so
                ' the spawner must supply one.
                .LoginCredentials = _cfg.SpawnParameters.LoginCredentials
                ' Clears any earlier verification, so no result from a previous attempt survives a
                ' refresh.
                .VerifyLoginResult = Nothing

                .ServerTextBox.Value = .LoginCredentials.Server
                .DatabaseTextBox.Value = .LoginCredentials.Database
                .SecurityWebServiceURLTextBox.Value = .LoginCredentials.SecurityWebServiceURL
                .UserNameTextBox.Value = .LoginCredentials.Username
                ' The password is never prefilled; the user types it each time the controls are
                ' refreshed.
                .PasswordTextBox.Value = Nothing

                WFSV.IsSuppressEvents = False

                ' The values just loaded count as unchanged.
                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Collects every missing entry before reporting, so one message box lists all of them, and
        ''' returns True only when the list stays empty. Example: a blank server and an empty
        ''' password give two lines joined by a newline.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim errorsFound As New List(Of String)()

            With _cfg.Fields

                If String.IsNullOrWhiteSpace(CStr(.ServerTextBox.Value)) Then errorsFound.Add("Please enter the Database Server")
                If String.IsNullOrWhiteSpace(CStr(.DatabaseTextBox.Value)) Then errorsFound.Add("Please enter the Database")
                If String.IsNullOrWhiteSpace(CStr(.SecurityWebServiceURLTextBox.Value)) Then errorsFound.Add("Please enter the Security Service")
                If String.IsNullOrWhiteSpace(CStr(.UserNameTextBox.Value)) Then errorsFound.Add("Please enter your User Name")
                ' The password uses IsNullOrEmpty, so a password made only of spaces passes here,
                ' and Main_Save sends it untrimmed.
                If String.IsNullOrEmpty(CStr(.PasswordTextBox.Value)) Then errorsFound.Add("Please enter your Password")

                If errorsFound.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorsFound))
                End If

            End With

            Return (errorsFound.Count = 0)
        End Function

        ''' <summary>
        ''' Saving this screen is the login itself: the credentials are filled in from the typed
        ''' server details and checked by the security web service. A refusal shows the service's message
        ''' and leaves the dialog open.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' IsFullLogin True with no AppInstance marks credentials typed in by hand. The
                ' instance login does the opposite and stores an instance index.
                .LoginCredentials.IsFullLogin = True
                .LoginCredentials.AppInstance = Nothing
                ' Trim is only safe because Main_PreSave has already rejected blank text; without
                ' that step an empty box can throw here.
                .LoginCredentials.Server = CStr(.ServerTextBox.Value).Trim
                .LoginCredentials.Database = CStr(.DatabaseTextBox.Value).Trim
                .LoginCredentials.SecurityWebServiceURL = CStr(.SecurityWebServiceURLTextBox.Value).Trim
                .LoginCredentials.Username = CStr(.UserNameTextBox.Value).Trim
                .LoginCredentials.Password = CStr(.PasswordTextBox.Value)

                ' The check goes to the service at the URL just typed, with this machine's name
                ' sent alongside the user.
                .VerifyLoginResult = SecurityHelper.VerifyLogin(.LoginCredentials.FullUsername, .LoginCredentials.Password, Environment.MachineName, .LoginCredentials.SecurityWebServiceURL)

                If Not .VerifyLoginResult.Success Then
                    MessageBoxHelper.ShowOK(.VerifyLoginResult.ErrorMessage, True)
                    ' The refused password is wiped and InitialControl is pinned to the password
                    ' box, so SelectInitialControl focuses it instead of choosing for itself.
                    .PasswordTextBox.Value = Nothing
                    _cfg.InitialControl = .PasswordTextBox
                    _cfg.SelectInitialControl()
                    Return False
                End If

                ' Reached only when the service accepted the login; True lets the caller close the
                ' dialog with OK.
                IsDirty = False
                Return True
            End With
        End Function

    End Class

End Namespace
