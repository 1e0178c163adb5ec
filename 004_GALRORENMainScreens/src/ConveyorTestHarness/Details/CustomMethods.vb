Imports System.Net.Http.Headers
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace ConveyorTestHarness.Details

    ''' <summary>
    ''' Handlers for a test form with four sections: Login, Conveyor Mode, Asset Check-In and
    ''' Re-Sort. Each Get/Post handler builds a relative URI from that section's fields and sends it
    ''' to the root URL supplied by WebServiceHelper. It then hands the result to UpdateResponse.
    ''' UpdateResponse colours the section's response box with a traffic light, locks the section
    ''' until its reset runs, and returns Cancel when the result is red. A login that passes
    ''' validation stores its authorisation key, which every later request sends.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Fields"

        ''' <summary>
        ''' Source of the Fields collection; every method reads and writes form controls through it
        ''' inside With blocks.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Nothing until a Login response passes ValidateLoginModel; after that it is sent as the
        ''' "authorization" header on every HttpGet and HttpPost. LoginReset does not clear it, so
        ''' it outlives a reset of the Login section.
        ''' </summary>
        Private _authorizationKey As String

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Only keeps the configuration; controls are reached through _cfg.Fields each time a
        ''' method runs.
        ''' </summary>
        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Runs all four resets with Nothing sender and args, so every section starts blue and
        ''' editable, and the Check-In and Re-Sort identifiers get fresh GUIDs.
        ''' </summary>
        Friend Function PostInitialise() As ICustomMethodResult

            LoginReset(Nothing, Nothing)
            ConveyorModeReset(Nothing, Nothing)
            AssetCheckInReset(Nothing, Nothing)
            ReSortReset(Nothing, Nothing)

            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Sends a GET with no parameters; UpdateResponse validates the reply as a
        ''' ConveyorModeModel. It has no permission branch for this box, so this button can be
        ''' pressed again without a reset.
        ''' </summary>
        Friend Function ConveyorMode_GetButton_Click(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                Return UpdateResponse(.ConveyorModeResponseTextBox, HttpGet("ConveyorMode"))
            End With
        End Function

        ''' <summary>
        ''' If(..., "") turns a Nothing value into an empty string before escaping, and
        ''' EscapeDataString encodes reserved characters, so a password such as "a&amp;b" is sent as
        ''' "a%26b". The credentials travel in the query string and the POST has no body.
        ''' </summary>
        Friend Function Login_PostButton_Click(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                Return UpdateResponse(.LoginResponseTextBox, HttpPost($"Login?Username={Uri.EscapeDataString(If(.UsernameTextBox.Value, ""))}&Password={Uri.EscapeDataString(If(.PasswordTextBox.Value, ""))}"))
            End With
        End Function

        ''' <summary>
        ''' The Boolean IsChecked is interpolated as "True" or "False". UniqueIdentifier is the GUID
        ''' placed by AssetCheckInReset, and UpdateResponse later passes it to
        ''' ValidateConveyorResult.
        ''' </summary>
        Friend Function AssetCheckIn_PostButton_Click(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                Return UpdateResponse(.AssetCheckInResponseTextBox, HttpPost($"AssetCheckIn?UniqueIdentifier={.UniqueIdentifierTextBox.Value}&AssetSerialNo={.AssetSerialNoTextBox.Value}&AssetModel={.AssetModelTextBox.Value}&Manufacturer={.ManufacturerTextBox.Value}&ManufactureYear={.ManufactureYearTextBox.Value}&Badge={.BadgeTextBox.Value}&Label={.LabelTextBox.Value}&ModuleSerialNo={.ModuleSerialNoTextBox.Value}&ManufacturerSerialNo={.ManufacturerSerialNoTextBox.Value}&HasAttachedAsset={.HasAttachedAssetCheckBox.IsChecked}"))
            End With
        End Function

        ''' <summary>
        ''' The reply goes to ReSortResponseTextBox; UpdateResponse matches that box by name to
        ''' choose the Re-Sort locking branch and the ConveyorResult validation.
        ''' </summary>
        Friend Function ConveyorLane_ByAssetSerialNo_PostButton_Click(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                Return UpdateResponse(.ReSortResponseTextBox, HttpPost($"ReSort?UniqueIdentifier={.ReSortUniqueIdentifierTextBox.Value}&AssetSerialNo={.ReSortAssetSerialNoTextBox.Value}"))
            End With
        End Function

        ''' <summary>
        ''' Returns the Login section to its editable, blue starting state and undoes what
        ''' UpdateResponse locked or renamed.
        ''' </summary>
        Friend Function LoginReset(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                ' This test must come before the back colour is reset to blue below, otherwise it
                ' would always see blue. A red box keeps the entered credentials so the user can
                ' correct them. Green, yellow or blue clears them.
                If .LoginResponseTextBox.ReadOnlyBackColor <> TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Red) Then
                    .UsernameTextBox.Value = Nothing
                    .PasswordTextBox.Value = Nothing
                End If
                .LoginResponseTextBox.Value = Nothing
                .UsernameTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .PasswordTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                ' Undoes the Disabled state UpdateResponse gives the post button after any
                ' non-critical response.
                .Login_PostButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .LoginResponseTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .LoginResponseTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .LoginResponseTextBox.ControlPermissions.ApplyPermissionType()
                ' Restores the caption that UpdateResponse changes to "C&ancel" when a result is
                ' not green.
                .Login_ClearButton.ResetCaption()
            End With
            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' The Conveyor Mode section has no inputs, so only the response box is cleared and turned
        ''' blue.
        ''' </summary>
        Friend Function ConveyorModeReset(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                .ConveyorModeResponseTextBox.Value = Nothing
                .ConveyorModeResponseTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .ConveyorModeResponseTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .ConveyorModeResponseTextBox.ControlPermissions.ApplyPermissionType()
            End With
            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Same red rule as LoginReset: after a red result every entered value is kept. The
        ''' UniqueIdentifier is replaced on every reset, so a retry after red still sends a new GUID
        ''' with the old field values.
        ''' </summary>
        Friend Function AssetCheckInReset(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                If .AssetCheckInResponseTextBox.ReadOnlyBackColor <> TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Red) Then
                    .AssetSerialNoTextBox.Value = Nothing
                    .AssetModelTextBox.Value = Nothing
                    .BadgeTextBox.Value = Nothing
                    .LabelTextBox.Value = Nothing
                    .ManufacturerTextBox.Value = Nothing
                    .ManufactureYearTextBox.Value = Nothing
                    .ModuleSerialNoTextBox.Value = Nothing
                    .ManufacturerSerialNoTextBox.Value = Nothing
                    .HasAttachedAssetCheckBox.IsChecked = False
                End If
                ' Guid.ToString gives the 36-character hyphenated form, for example
                ' "3f2504e0-4f89-11d3-9a0c-0305e82c3301". The same string is later checked against
                ' the reply's UniqueIdentifier only for presence.
                .UniqueIdentifierTextBox.Value = System.Guid.NewGuid.ToString
                .AssetCheckInResponseTextBox.Value = Nothing
                .UniqueIdentifierTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .AssetSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .AssetModelTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .BadgeTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .LabelTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .ManufacturerTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .ManufactureYearTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .ModuleSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .ManufacturerSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .HasAttachedAssetCheckBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                ' The response box itself is re-enabled here because UpdateResponse sets it
                ' ReadOnly after a check-in response.
                .AssetCheckInResponseTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .AssetCheckIn_PostButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .AssetCheckInResponseTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .AssetCheckInResponseTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .AssetCheckInResponseTextBox.ControlPermissions.ApplyPermissionType()
                .AssetCheckIn_ClearButton.ResetCaption()
            End With
            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Only the serial number is cleared when the last result was not red; the Re-Sort
        ''' identifier is regenerated in every case.
        ''' </summary>
        Friend Function ReSortReset(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                If .ReSortResponseTextBox.ReadOnlyBackColor <> TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Red) Then
                    .ReSortAssetSerialNoTextBox.Value = Nothing
                End If
                .ReSortUniqueIdentifierTextBox.Value = System.Guid.NewGuid.ToString
                .ReSortResponseTextBox.Value = Nothing
                .ReSortUniqueIdentifierTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .ReSortAssetSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .ConveyorLane_ByAssetSerialNo_PostButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                .ReSortResponseTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .ReSortResponseTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Blue)
                .ReSortResponseTextBox.ControlPermissions.ApplyPermissionType()
                .ConveyorLane_ByAssetSerialNo_ClearButton.ResetCaption()
            End With
            Return New CustomMethodSuccess
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Resolves the root URL first; if that fails, the error message is wrapped so
        ''' UpdateResponse shows it as "Http Error". A 4xx or 5xx status does not throw from
        ''' GetAsync, so its body and status reach UpdateResponse as a normal result for JSON
        ''' checks.
        ''' </summary>
        Private Function HttpGet(requestUri As String) As WebServiceHelper.WebServiceResult
            Dim jhResult As JobHelperResult = WebServiceHelper.GetRootURL()
            If jhResult.IsCriticalError Then
                Return New WebServiceHelper.WebServiceResult(jhResult.CriticalErrorMessage)
            End If

            Dim rootUrl As String = jhResult.Information
            Using httpClient As New System.Net.Http.HttpClient
                Try
                    ' New Uri throws here if the root URL is not absolute. That exception has no
                    ' inner exception, so the message passed below is Nothing.
                    httpClient.BaseAddress = New System.Uri(rootUrl)
                    httpClient.DefaultRequestHeaders.Accept.Add(
                        New MediaTypeWithQualityHeaderValue("application/json"))
                    ' TryAddWithoutValidation sends the stored key exactly as received, without
                    ' header-format checks, and only once a login has stored one.
                    If _authorizationKey IsNot Nothing Then httpClient.DefaultRequestHeaders.TryAddWithoutValidation("authorization", _authorizationKey)
                    ' Result blocks the calling UI thread until the reply arrives. A failed task
                    ' throws an AggregateException whose InnerException carries the real cause,
                    ' which is why the Catch reads ex.InnerException.
                    Dim response As System.Net.Http.HttpResponseMessage = httpClient.GetAsync(requestUri).Result
                    Return New WebServiceHelper.WebServiceResult(response.Content.ReadAsStringAsync().Result, response.StatusCode, requestUri)
                Catch ex As Exception
                    Return New WebServiceHelper.WebServiceResult(ex.InnerException?.Message)
                End Try
            End Using

        End Function

        ''' <summary>
        ''' Same flow as HttpGet, except that it POSTs with Nothing as content. Every parameter is
        ''' therefore in the query string of requestUri.
        ''' </summary>
        Private Function HttpPost(requestUri As String) As WebServiceHelper.WebServiceResult
            Dim jhResult As JobHelperResult = WebServiceHelper.GetRootURL()
            If jhResult.IsCriticalError Then
                Return New WebServiceHelper.WebServiceResult(jhResult.CriticalErrorMessage)
            End If

            Dim rootUrl As String = jhResult.Information
            Using httpClient As New System.Net.Http.HttpClient
                Try
                    httpClient.BaseAddress = New System.Uri(rootUrl)
                    httpClient.DefaultRequestHeaders.Accept.Add(
                        New MediaTypeWithQualityHeaderValue("application/json"))
                    If _authorizationKey IsNot Nothing Then httpClient.DefaultRequestHeaders.TryAddWithoutValidation("authorization", _authorizationKey)
                    Dim response As System.Net.Http.HttpResponseMessage = httpClient.PostAsync(requestUri, Nothing).Result
                    Return New WebServiceHelper.WebServiceResult(response.Content.ReadAsStringAsync().Result, response.StatusCode, requestUri)

                Catch ex As Exception
                    Return New WebServiceHelper.WebServiceResult(ex.InnerException?.Message)
                End Try
            End Using
        End Function

        ''' <summary>
        ''' Works out a traffic-light status for one reply, writes the formatted request and
        ''' response into responseControl, and locks the matching section. It identifies the section
        ''' by comparing control names against the four response boxes. It returns
        ''' CustomMethodCancel on red and CustomMethodSuccess on green or yellow.
        ''' </summary>
        Private Function UpdateResponse(ByVal responseControl As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox,
                                        ByVal apiResult As WebServiceHelper.WebServiceResult) As ICustomMethodResult

            With _cfg.Fields
                ' Green is the default; only the checks below can downgrade it, to red or to
                ' yellow.
                Dim status As DAL.Constants.Enums.TrafficLight = DAL.Constants.Enums.TrafficLight.Green

                ' A transport or root-URL failure shows only the message. The section's inputs are
                ' not locked, so the user can resend at once.
                If apiResult.IsCriticalError Then
                    status = DAL.Constants.Enums.TrafficLight.Red
                    responseControl.Value = $"Http Error: {apiResult.CriticalErrorMessage}"
                Else
                    Dim isLoginResponse As Boolean = (responseControl.Name = .LoginResponseTextBox.Name)
                    Dim isConveyorModeResponse As Boolean = (responseControl.Name = .ConveyorModeResponseTextBox.Name)
                    Dim isAssetCheckInResponse As Boolean = (responseControl.Name = .AssetCheckInResponseTextBox.Name)
                    Dim isReSortResponse As Boolean = (responseControl.Name = .ReSortResponseTextBox.Name)
                    ' Uses the Check-In GUID for the Check-In box and the Re-Sort GUID for every
                    ' other box. Only the ConveyorResult branch reads it.
                    Dim requestUniqueIdentifier As String = If(isAssetCheckInResponse, .UniqueIdentifierTextBox.Value, .ReSortUniqueIdentifierTextBox.Value)

                    ' Error shapes recognised by IsErrorResult go red without any model validation
                    ' or message box.
                    Dim isError As Boolean = IsErrorResult(apiResult.Json)
                    If isError Then
                        status = DAL.Constants.Enums.TrafficLight.Red
                    Else
                        If isLoginResponse Then
                            Dim jhResult As JobHelperResult = ValidateLoginModel(apiResult.Json)
                            If jhResult.IsCriticalError Then
                                status = DAL.Constants.Enums.TrafficLight.Red
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(jhResult.CriticalErrorMessage, False)
                            End If
                        ElseIf isConveyorModeResponse Then
                            Dim jhResult As JobHelperResult = ValidateConveyorModeModel(apiResult.Json)
                            If jhResult.IsCriticalError Then
                                status = DAL.Constants.Enums.TrafficLight.Red
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(jhResult.CriticalErrorMessage, False)
                            End If
                        Else
                            Dim jhResult As JobHelperResult = ValidateConveyorResult(requestUniqueIdentifier, apiResult.Json)
                            If jhResult.IsCriticalError Then
                                status = DAL.Constants.Enums.TrafficLight.Red
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(jhResult.CriticalErrorMessage, False)
                            Else
                                ' A plain text match on the raw body. It needs camelCase keys
                                ' written with no space after the colon. For example,
                                ' {"errorMessage":null,"warningMessage":"Lane full",...} passes
                                ' the first test, fails the second, and turns yellow. A non-null
                                ' errorMessage turns red.
                                If Not apiResult.Json.Contains("""errorMessage"":null") Then
                                    status = DAL.Constants.Enums.TrafficLight.Red
                                ElseIf Not apiResult.Json.Contains("""warningMessage"":null") Then
                                    status = DAL.Constants.Enums.TrafficLight.Yellow
                                End If
                            End If
                        End If
                    End If

                    ' For a 200 reply the status line reads "Http Status Code: 200 (OK)": the
                    ' numeric code, then the enum name, then the body re-indented by FormatJson.
                    responseControl.Value = $"Request:{vbNewLine}{vbNewLine}{apiResult.RequestUri}{vbNewLine}{vbNewLine}{vbNewLine}Response:{vbNewLine}{vbNewLine}Http Status Code: {CType(apiResult.HttpStatusCode, Integer)} ({apiResult.HttpStatusCode}){vbNewLine}{vbNewLine}{FormatJson(apiResult.Json)}"

                    ' Set permissions
                    Dim isReady As Boolean = (status = DAL.Constants.Enums.TrafficLight.Green)

                    ' Every non-critical reply locks the section, green ones included. Inputs
                    ' become ReadOnly and the post button Disabled until the section's reset
                    ' method runs.
                    If isLoginResponse Then
                        .UsernameTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .PasswordTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .Login_PostButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                        If Not isReady Then .Login_ClearButton.Caption = "C&ancel"
                    ElseIf isAssetCheckInResponse Then
                        .UniqueIdentifierTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .AssetSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .AssetModelTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .BadgeTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .LabelTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .ManufacturerTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .ManufactureYearTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .ModuleSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .ManufacturerSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .HasAttachedAssetCheckBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .AssetCheckInResponseTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .AssetCheckIn_PostButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                        If Not isReady Then .AssetCheckIn_ClearButton.Caption = "C&ancel"
                    ElseIf isReSortResponse Then
                        .ReSortUniqueIdentifierTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .ReSortAssetSerialNoTextBox.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        .ConveyorLane_ByAssetSerialNo_PostButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                        If Not isReady Then .ConveyorLane_ByAssetSerialNo_ClearButton.Caption = "C&ancel"
                    End If
                End If

                ' Colours are applied in every outcome, including a critical error, and
                ' ApplyPermissionType is called after the box's permission type may have changed
                ' above.
                responseControl.ForeColor = TrafficLightHelper.TrafficLightFGColour(status)
                responseControl.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(status)
                responseControl.ControlPermissions.ApplyPermissionType()

                If status = DAL.Constants.Enums.TrafficLight.Red Then
                    Return New CustomMethodCancel
                Else
                    Return New CustomMethodSuccess
                End If
            End With
        End Function

        ''' <summary>
        ''' Returns True for bodies that look like error replies. These are: text containing "One or
        ''' more validation errors occurred", an object of exactly four properties that includes
        ''' "status", or an object whose only property is "errorMessage". Example:
        ''' {"errorMessage":"Bad serial"} gives True. A four-property ConveyorResult without
        ''' "status" gives False.
        ''' </summary>
        Private Function IsErrorResult(json As String) As Boolean
            With _cfg.Fields
                Try
                    ' JObject.Parse throws for a body that is not a JSON object, such as an array
                    ' or plain text. The Catch turns that into False, so such bodies go on to
                    ' model validation, which then reports the failure.
                    Dim jsonObject As JObject = JObject.Parse(json)

                    If json Is Nothing Then
                        Return True
                    End If
                    If json.Contains("One or more validation errors occurred") Then
                        Return True
                    End If

                    If jsonObject.Count = 4 AndAlso jsonObject.ContainsKey("status") Then
                        Return True
                    End If
                    If jsonObject.Count = 1 AndAlso jsonObject.ContainsKey("errorMessage") Then
                        Return True
                    End If

                    Return False

                Catch ex As Exception
                    Return False
                End Try
            End With
        End Function

        ''' <summary>
        ''' Deserialises into LoginModel; Json.NET matches property names case-insensitively, so
        ''' "dbUserID" fills DBUserID. Each missing field adds one line to the message. Malformed
        ''' JSON or a wrong type, such as DBUserID "abc", throws and becomes the Catch result.
        ''' </summary>
        Private Function ValidateLoginModel(json As String) As JobHelperResult
            Const preMessage As String = "An error occurred while"
            Dim messagePrefix As String = "The Login response is not valid: "

            With _cfg.Fields
                Try
                    Dim loginModel As LoginModel = JsonConvert.DeserializeObject(Of LoginModel)(json)

                    Dim messages As New List(Of String)

                    If Not loginModel.DBUserID.HasValue Then
                        messages.Add("* DBUserID is required")
                    End If
                    If loginModel.DisplayName Is Nothing Then
                        messages.Add("* DisplayName is required")
                    End If
                    If loginModel.Authorisation Is Nothing Then
                        messages.Add("* Authorisation is required")
                    End If

                    ' Any missing field returns early, so a failed login leaves any previously
                    ' stored key in place.
                    If messages.Count > 0 Then
                        Return New JobHelperResult(
                            $"The API Response is not valid:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, messages)}",
                            Nothing, False, Nothing, messagePrefix)
                    End If

                    ' Store authorisation (key)
                    _authorizationKey = loginModel.Authorisation

                    ' A result with no critical error message; UpdateResponse only tests
                    ' IsCriticalError.
                    Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

                Catch ex As Exception
                    Return New JobHelperResult(ex, $"{preMessage} validating the Login response", Nothing)
                End Try
            End With
        End Function

        ''' <summary>
        ''' Follows the same pattern as ValidateLoginModel with two required fields and no stored
        ''' state. Both are nullable in the model, so an absent field stays Nothing and is reported
        ''' rather than defaulting to 0 or empty.
        ''' </summary>
        Private Function ValidateConveyorModeModel(json As String) As JobHelperResult
            Const preMessage As String = "An error occurred while"
            Dim messagePrefix As String = "The Conveyor Mode response is not valid: "

            With _cfg.Fields
                Try
                    Dim conveyorModeModel As ConveyorModeModel = JsonConvert.DeserializeObject(Of ConveyorModeModel)(json)

                    Dim messages As New List(Of String)

                    ' Validate the "ConveyorMode" model
                    If Not conveyorModeModel.ConveyorModeID.HasValue Then
                        messages.Add("* ConveyorModeID is required")
                    End If
                    If conveyorModeModel.ConveyorModeName Is Nothing Then
                        messages.Add("* ConveyorModeName is required")
                    End If

                    If messages.Count > 0 Then
                        Return New JobHelperResult(
                            $"The API Response is not valid:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, messages)}",
                            Nothing, False, Nothing, messagePrefix)
                    End If

                    Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

                Catch ex As Exception
                    Return New JobHelperResult(ex, $"{preMessage} validating the Conveyor Mode response", Nothing)
                End Try
            End With
        End Function

        ''' <summary>
        ''' Validates a Check-In or Re-Sort reply. It checks key names on the raw JObject, the
        ''' presence of UniqueIdentifier and ConveyorNo, and that ConveyorNo names an existing lane.
        ''' Messages are collected so the user sees every problem in one box.
        ''' </summary>
        Private Function ValidateConveyorResult(requestUniqueIdentifier As String, json As String) As JobHelperResult
            With _cfg.Fields
                Const preMessage As String = "An error occurred while"
                Dim errorMessage As String = $"{preMessage} validating the ConveyorResult response"
                Dim messagePrefix As String = "The ConveyorResult response is not valid: "

                Try
                    Dim jsonObject As JObject = JObject.Parse(json)

                    Dim messages As New List(Of String)

                    ' Validate the "ConveyorResult" model
                    If jsonObject.ContainsKey("ErrorMessage") Then
                        messages.Add("* ErrorMessage is not specified")
                    End If
                    If jsonObject.ContainsKey("WarningMessage") Then
                        messages.Add("* WarningMessage is not specified")
                    End If

                    Dim conveyorResult As ConveyorResult = JsonConvert.DeserializeObject(Of ConveyorResult)(json)
                    ' UpdateResponse passes the textbox value, so the reply's UniqueIdentifier is
                    ' required whenever that box holds a value. Only its presence is checked, not
                    ' equality with the sent GUID.
                    If requestUniqueIdentifier IsNot Nothing Then
                        If conveyorResult.UniqueIdentifier Is Nothing Then
                            messages.Add("* UniqueIdentifier is required")
                        End If
                    End If
                    If Not conveyorResult.ConveyorNo.HasValue Then
                        messages.Add("* ConveyorNo is required")
                    End If

                    ' The lane list is fetched on every validation. If the fetch fails, its
                    ' CacheItem becomes the error result and the collected messages are dropped.
                    Dim jhResult As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.ConveyorLane_List.Get(False, Nothing)
                    If Not jhResult.Success Then
                        Return New JobHelperResult(jhResult, False, False, errorMessage, Nothing)
                    End If
                    ' Keeps lane rows whose LANENO equals ConveyorNo. With lanes 1 to 4 listed, a
                    ' ConveyorNo of 7 leaves no rows and adds the message.
                    If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(jhResult.Data, GALROREN.Common.DAL.Silos.ConveyorLane_List.Fields.LANENO, conveyorResult.ConveyorNo)) Then
                        messages.Add($"* {messagePrefix}: ConveyorNo is not a valid Lane No")
                    End If

                    If messages.Count > 0 Then
                        Return New JobHelperResult(
                        $"The API Response is not valid:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, messages)}",
                        Nothing, False, Nothing, messagePrefix)
                    End If

                    Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

                Catch ex As Exception
                    Return New JobHelperResult(ex, errorMessage, Nothing)
                End Try
            End With
        End Function

        ''' <summary>
        ''' Round-trips the body through Json.NET to re-indent it. A body that is not JSON makes
        ''' DeserializeObject throw, and UpdateResponse does not catch that exception.
        ''' </summary>
        Private Function FormatJson(json As String) As String
            Return JsonConvert.SerializeObject(JsonConvert.DeserializeObject(json), Formatting.Indented)
        End Function

#End Region

#Region "Structs"

        ''' <summary>
        ''' Models a body holding just ErrorMessage, the single-property shape IsErrorResult treats
        ''' as an error.
        ''' </summary>
        Public Structure ErrorResult
            Public Property ErrorMessage As String
        End Structure

        Public Structure ConveyorModeModel
            Public Property ConveyorModeID As Integer?
            Public Property ConveyorModeName As String
        End Structure

        ''' <summary>
        ''' DBUserID is nullable so an absent value stays Nothing and ValidateLoginModel can report
        ''' it. Authorisation becomes _authorizationKey when all three fields are present.
        ''' </summary>
        Public Structure LoginModel
            Public Property DBUserID As Integer?
            Public Property DisplayName As String
            Public Property Authorisation As String
        End Structure

        ''' <summary>
        ''' Shape of Check-In and Re-Sort replies. Deserialisation fills UniqueIdentifier and
        ''' ConveyorNo for validation, while ErrorMessage and WarningMessage are judged from the raw
        ''' JSON text instead.
        ''' </summary>
        Public Structure ConveyorResult
            Public Property ErrorMessage As String
            Public Property WarningMessage As String
            Public Property UniqueIdentifier As String
            Public Property ConveyorNo As Integer?
        End Structure

#End Region

    End Class

End Namespace
