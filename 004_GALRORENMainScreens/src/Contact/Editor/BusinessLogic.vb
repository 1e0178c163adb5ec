' Drives a contact editor dialog: it reacts to control events, tracks unsaved changes, decides
' which command buttons are usable, and runs save, cancel and delete. All shared state is reached
' through the Configuration held in _cfg, which supplies the Fields, the DataBinder, the dialog
' form and the spawn parameters. Each field-change handler marks the DataBinder dirty and then
' calls Main_RefreshControlPermissions, which asks Main_IsValid whether Save may be offered. Most
' handlers catch exceptions into SetAbortAndClose and report to the main form when the
' configuration is flagged to abort. Saving runs Main_PreSave, then Main_Save, and then closes,
' reloads or resets the screen.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security


Namespace Contact.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Read-only, set once by the constructor. Every method reaches fields, data binding, the
        ''' dialog form and spawn parameters through this object, so all of them share the same
        ''' state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration                  '' configuration and current field set
        ''' <summary>
        ''' Written only by RefreshState, so it stays Nothing until RefreshState has run at least
        ''' once.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Exposes the state computed by the last RefreshState call. It is not recomputed on read,
        ''' so it can lag behind ContactID until RefreshState is called again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#Region "Init"

        ''' <summary>
        ''' Only stores the configuration; no fields or permissions are touched here, and
        ''' CurrentState is Nothing until RefreshState runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "UI Event Handlers"

#End Region

#Region "Control Event Handlers"

        ''' <summary>
        ''' Opens the address editor for the current AddressID. If the user does not cancel, the
        ''' chosen AddressID is copied back and the short address text is reloaded. The record is
        ''' then marked dirty and the button permissions are recalculated, so Save can become
        ''' available.
        ''' </summary>
        Public Sub MAIN_EDITADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                ' The spawn parameters carry the current AddressID. Inside the address editor, a
                ' Nothing ID is the only case that has no existing address to load.
                Dim res = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.Address.Editor.Configuration), New GALROREN.Main.Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.AddressID})
                Dim flds As GALROREN.Main.Screens.Address.Editor.Fields = DirectCast(res.Fields, GALROREN.Main.Screens.Address.Editor.Fields)

                ' Any result other than Cancel counts as acceptance, so OK, Yes or any other
                ' non-Cancel result all copy the ID back.
                If res.Result <> System.Windows.Forms.DialogResult.Cancel Then

                    .AddressID = flds.AddressID
                    ' Called directly so the short address text reflects the new ID before the
                    ' dirty flag and permissions are updated.
                    _cfg.BusinessLogic.AddressID_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the editor. The checks are one ElseIf chain, so only the first
        ''' matching key is acted on. Alt+S and Alt+C run their command only when that button's
        ''' current permission is Allowed; F11 and F12 only highlight the button.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        ' F7 and F8 pass False and True to the same method, so they step focus in
                        ' opposite directions from the active control.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Selecting the button first moves focus off the editor the user was
                        ' typing in, and only then does the save run.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                            .Fields.MainSaveButton.Select()
                            ' Nothing is passed for sender and args; neither click handler reads
                            ' them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                            .Fields.MainCancelButton.Select()
                            ' CancelButton_Click has no permission check of its own, so this test
                            ' is the only thing gating Alt+C.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch scrdex As ScreenDataException
                ' A ScreenDataException passes its message, parameter text and user-facing message
                ' separately; any other exception is passed whole. The Finally block runs even
                ' when nothing was thrown. If IsAbortAndClose was already set earlier, the
                ' critical error is therefore reported again here.
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Reloads the read-only short address from the address data layer, using the record for
        ''' the current AddressID. It does not set the dirty flag; MAIN_EDITADDRESSBUTTON_Click does
        ''' that after calling it.
        ''' </summary>
        Public Sub AddressID_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                '' get the associated records and assign them
                With _cfg.Fields

                    If .AddressID.HasValue Then
                        ' Fetches the address record by ID and reads the single SHORTADDRESS
                        ' column as a String.
                        .ShortAddressTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Address.Fields.SHORTADDRESS, True)
                    Else
                        .ShortAddressTextBox.Value = Nothing                       '' will only happen on New
                    End If

                End With

            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The field-change handlers below all follow this pattern. They mark the binder dirty and
        ''' then recalculate permissions, so one edit can make Save available and switch the Cancel
        ''' caption.
        ''' </summary>
        Public Sub DepartmentTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Email is one of the fields Main_IsValid requires. If this edit leaves Value as Nothing,
        ''' the refresh that follows hides Save even though the record is dirty.
        ''' </summary>
        Public Sub EmailAddressTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-refresh pattern; the fax number is not checked by Main_IsValid.
        ''' </summary>
        Public Sub FaxNoTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same pattern; first name is not one of the fields Main_IsValid checks.
        ''' </summary>
        Public Sub FirstNameTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Checkbox toggles follow the same dirty-and-refresh pattern as the text fields.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub IsConsignmentSummaryRecipientCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub IsForeignAssetRecipientCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub IsInvoiceRecipientCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same pattern. None of the recipient or key-contact checkboxes take part in validation
        ''' except IsWEEECheckBox.
        ''' </summary>
        Public Sub IsKeyContactCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub IsRepatAssetAllOwnerRecipientCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub IsRepatAssetSuggestedOwnerRecipientCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub IsStatementApprovalRecipientCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Besides marking the record dirty, this updates the Position label's asterisk to match
        ''' the rule in Main_IsValid. When the box is checked, Position is required. The caption is
        ''' updated before the permission refresh, so the label and the Save button change together.
        ''' </summary>
        Public Sub IsWEEECheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .IsWEEECheckBox.IsChecked Then
                        .PositionTextBox_Label.Caption = "Position: *"
                    Else
                        .PositionTextBox_Label.Caption = "Position: "
                    End If
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern as the other text fields.
        ''' </summary>
        Public Sub LastNameTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub MobilePhoneTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub NotesTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub OfficePhoneTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' With IsWEEECheckBox checked, a Position value of Nothing makes Main_IsValid fail, so
        ''' Save stays hidden until Position is filled in.
        ''' </summary>
        Public Sub PositionTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Fires on selection changes, not text edits, but applies the same dirty-and-refresh
        ''' pattern.
        ''' </summary>
        Public Sub TitleIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#End Region

#Region "Control Permissions"

        ''' <summary>
        ''' Sets the modal permission of Save, Cancel and Delete from three inputs: the dirty flag,
        ''' Main_IsValid and whether ContactID has a value. For example, with the record dirty,
        ''' Email set and IsWEEE unchecked, Save is Allowed and Cancel reads "&amp;Cancel". Delete
        ''' is Allowed only when editing an existing contact.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            ' A Static local keeps its value between calls on this instance; it mirrors the last
            ' dirty flag seen.
            Static s_abortFlag As Boolean

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True
                If (Not Me.Main_IsValid()) Then
                    isValid = False
                End If

                If (isDirty <> s_abortFlag) Then
                    s_abortFlag = isDirty
                End If

                ' Save is offered only when there is something to save and it passes validation;
                ' otherwise it is both hidden and inactive.
                If isDirty AndAlso isValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenInactive
                End If
                ' ResetCaption restores the button's default caption when nothing has changed.
                ' "&Cancel" is used only while there are unsaved edits, and the ampersand marks C
                ' as the access key.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is always allowed, whatever the dirty or valid state, so the dialog can
                ' always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
                ' A new contact has no ContactID, so Delete is hidden until the record has been
                ' saved.
                If .ContactID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenInactive
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns False at the first failing rule. Email must not be Nothing, and Position must
        ''' not be Nothing when IsWEEECheckBox is checked. For example, Email set with WEEE checked
        ''' and Position Nothing gives False. Only Nothing is tested, so a value that is present but
        ''' empty passes.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                If .EmailAddressTextBox.Value Is Nothing Then
                    Return False
                End If
                If .IsWEEECheckBox.IsChecked = True AndAlso .PositionTextBox.Value Is Nothing Then
                    Return False
                End If

            End With

            Return True

        End Function

#End Region

#Region "State"
        ''' <summary>
        ''' Builds State from ContactID. The two Boolean arguments are always opposite: the first is
        ''' True only when ContactID has no value, the second only when it has one.
        ''' </summary>
        Protected Function GetState() As State
            Dim flds = _cfg.Fields
            Return New State(Not flds.ContactID.HasValue, flds.ContactID.HasValue)
        End Function

        ''' <summary>
        ''' Stores the current State and then re-applies the Save and Delete permissions. For each
        ''' button, ResetState runs before ApplyPermissionType. Cancel is not touched here.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = Me.GetState

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch scrdex As ScreenDataException
                _cfg.SetAbortAndClose(scrdex, scrdex.Message, scrdex.ParameterText, scrdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

#Region "Main Command button click events"
        ''' <summary>
        ''' Checks CurrentPermissionType again, so a call from the keyboard shortcut cannot save
        ''' while Save is blocked. Main_PreSave must return True before Main_Save is attempted.
        ''' close_on_save is never changed, so both follow-up blocks depend only on whether the save
        ''' succeeded.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
            Dim close_on_save As Boolean = True
            With _cfg.Fields

                '' only save if button is visible
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

                    '' OK, validations successful - save the data
                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim saved As Boolean = _cfg.DataBinder.Main_Save()

                        '' close the parent frame or refresh incase someone hits the save button after an error on delete
                        If saved And close_on_save Then
                            ' Close-on-save sets DialogResult OK for the caller. Otherwise, when
                            ' reset-on-save is off, the screen is reinitialised on the same
                            ' contact.
                            If _cfg.IsCloseOnSave Then
                                DirectCast(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    _cfg.IsInitialised = False
                                    ' The ID held in Fields is copied into SpawnParameters before
                                    ' Refresh, so the refreshed screen loads the contact that was
                                    ' just saved. For a newly created contact, the spawn
                                    ' parameters would otherwise still lack its ID.
                                    _cfg.SpawnParameters.ContactID = .ContactID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If
                        '' reset if checked
                        If saved And close_on_save Then
                            ' This block runs independently of the one above. If IsCloseOnSave and
                            ' IsResetOnSave are both True, the dialog result is set to OK and the
                            ' screen is also reset. Here SpawnParameters.ContactID is left as it
                            ' was.
                            If _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Cancels without checking for unsaved changes, so any pending edits are dropped without a
        ''' prompt. DialogResult is set to Cancel before Close, so the caller sees Cancel.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                DirectCast(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.Cancel
                DirectCast(_cfg.DialogForm, System.Windows.Forms.Form).Close()
            End With
        End Sub
        ''' <summary>
        ''' Asks for confirmation first; a No answer leaves everything unchanged. If the user
        ''' confirms but DataBinder.Delete returns False, DialogResult is not set and the dialog
        ''' stays open.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = System.Windows.Forms.DialogResult.Yes Then

                    If _cfg.DataBinder.Delete() Then                                  '' success - so just close the parent frame
                        DirectCast(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
                    End If

                End If
            End With

        End Sub

#End Region
    End Class

End Namespace
