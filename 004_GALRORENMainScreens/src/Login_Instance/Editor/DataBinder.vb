Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Login_Instance.Editor

    ''' <summary>
    ''' Binds the instance list, user name and password, validates them, and runs either the login
    ''' or the password reset against the chosen instance's security service.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Column names shared by the instance table and the combo box's value and display members.
        ''' </summary>
        Private Const APPINSTANCEID As String = "AppInstanceID"
        Private Const APPINSTANCENAME As String = "AppInstanceName"

        Public Property IsDirty As Boolean = False

        Sub New(ByVal configuration As GALROREN.Main.Screens.Login_Instance.Editor.Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' The instance list is keyed by its position in MAINFORMSV.AppInstances, which is what
        ''' LoginCredentials.AppInstance holds.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                .LoginCredentials = _cfg.SpawnParameters.LoginCredentials
                ' Clears any earlier verification, so no result from a previous attempt survives a
                ' refresh.
                .VerifyLoginResult = Nothing

                ' One row per instance, keyed by index. For example, three instances give rows 0,
                ' 1 and 2 with their names.
                Dim instances As New DataTable
                instances.Columns.Add(APPINSTANCEID, GetType(Integer))
                instances.Columns.Add(APPINSTANCENAME, GetType(String))
                For index As Integer = 0 To GALROREN.Main.MAINFORMSV.AppInstances.Count - 1
                    instances.Rows.Add(index, GALROREN.Main.MAINFORMSV.AppInstances(index).AppInstanceName)
                Next
                .AppInstanceComboBox.Initialize(instances, APPINSTANCEID, APPINSTANCENAME)

                ' An AppInstance of Nothing selects index 0, the first instance.
                .AppInstanceComboBox.SelectedValue = If(.LoginCredentials.AppInstance, 0)
                .UserNameTextBox.Value = .LoginCredentials.Username
                ' The password always starts empty.
                .PasswordTextBox.Value = Nothing

                WFSV.IsSuppressEvents = False

                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Lists every problem in one message and returns True only when there are none.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim errorsFound As New List(Of String)()

            With _cfg.Fields

                ' SelectedValue is nullable; having no value means no instance was chosen.
                If Not .AppInstanceComboBox.SelectedValue.HasValue Then errorsFound.Add("Please select a System")
                If String.IsNullOrWhiteSpace(CStr(.UserNameTextBox.Value)) Then errorsFound.Add("Please enter your User Name")
                ' The password uses IsNullOrEmpty, so spaces alone count as entered, and they are
                ' sent untrimmed.
                If String.IsNullOrEmpty(CStr(.PasswordTextBox.Value)) Then errorsFound.Add("Please enter your Password")

                If errorsFound.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorsFound))
                End If

            End With

            Return (errorsFound.Count = 0)
        End Function

        ''' <summary>
        ''' Saving this screen is the login itself: the credentials are filled in from the chosen
        ''' instance and checked by its security web service. A refusal shows the service's message
        ''' and leaves the dialog open.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' Taking Value is safe only because Main_PreSave rejected a missing selection. The
                ' index picks the same entry the combo row was built from.
                Dim instance As GALROREN.Main.Models.AppInstance = GALROREN.Main.MAINFORMSV.AppInstances(.AppInstanceComboBox.SelectedValue.Value)

                ' IsFullLogin False together with the instance index, so the next RefreshControls
                ' reselects this instance.
                .LoginCredentials.IsFullLogin = False
                .LoginCredentials.AppInstance = .AppInstanceComboBox.SelectedValue
                ' Server, database and service URL come from the chosen instance, not from typing.
                .LoginCredentials.Server = instance.Server
                .LoginCredentials.Database = instance.Database
                .LoginCredentials.SecurityWebServiceURL = instance.SecurityWebServiceURL
                .LoginCredentials.Username = CStr(.UserNameTextBox.Value).Trim
                .LoginCredentials.Password = CStr(.PasswordTextBox.Value)

                ' The chosen instance's service checks the full user name and password, along with
                ' this machine's name.
                .VerifyLoginResult = SecurityHelper.VerifyLogin(.LoginCredentials.FullUsername, .LoginCredentials.Password, Environment.MachineName, .LoginCredentials.SecurityWebServiceURL)

                If Not .VerifyLoginResult.Success Then
                    MessageBoxHelper.ShowOK(.VerifyLoginResult.ErrorMessage, True)
                    .PasswordTextBox.Value = Nothing
                    ' Pinning InitialControl keeps the focus on the cleared password box.
                    _cfg.InitialControl = .PasswordTextBox
                    _cfg.SelectInitialControl()
                    Return False
                End If

                ' Reached only on an accepted login; True lets MainSaveButton_Click set
                ' DialogResult OK.
                IsDirty = False
                Return True
            End With
        End Function

        ''' <summary>
        ''' Asks the chosen instance's security web service to email the user a password reset.
        ''' </summary>
        Public Function Main_PasswordReset() As Boolean

            With _cfg.Fields

                ' Does its own checks, because a reset does not go through Main_PreSave; no
                ' password is needed for a reset.
                If Not .AppInstanceComboBox.SelectedValue.HasValue OrElse String.IsNullOrWhiteSpace(CStr(.UserNameTextBox.Value)) Then
                    MessageBoxHelper.ShowOK("Please select a System and enter your User Name")
                    Return False
                End If

                Dim instance As GALROREN.Main.Models.AppInstance = GALROREN.Main.MAINFORMSV.AppInstances(.AppInstanceComboBox.SelectedValue.Value)
                ' The typed name is stored before FullUsername is read, so the reset uses it. It
                ' stays in the credentials even when the reset fails.
                .LoginCredentials.Username = CStr(.UserNameTextBox.Value).Trim

                ' The URL comes from the chosen instance directly, not from the credentials, which
                ' may still hold an earlier instance's values.
                Dim result = SecurityHelper.PasswordReset(.LoginCredentials.FullUsername, instance.SecurityWebServiceURL)
                ' Only a critical error stops here; any other result leads to the confirmation
                ' message.
                If result.IsCriticalError Then
                    MessageBoxHelper.ShowOK(result.CriticalErrorMessage, True)
                    Return False
                End If

                MessageBoxHelper.ShowOK("A password reset email has been sent to the email address held for your user.")
                Return True
            End With
        End Function

    End Class

End Namespace
