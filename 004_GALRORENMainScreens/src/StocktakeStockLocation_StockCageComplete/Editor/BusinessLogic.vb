' Runs the stocktake-completion editor for a stock cage or dispatch pallet, using the shared
' Configuration object for fields, data binder, dialog form and flags. It handles keys and control
' events, decides which controls are shown or allowed, and runs the save and cancel commands.
' RefreshState builds a State from the loaded fields and hides the pending-answer combo and its
' label through state permissions. Main_RefreshControlPermissions sets modal permissions from
' Main_IsValid, so Save is shown only once a required answer exists. Saving runs the binder
' pre-save, then CustomMethods.Main_PreSave, then the binder save, and finally closes or reloads
' the screen.
Imports GALROREN.Common.Helpers
Imports Security = RalnoRo.WinForms.Security

Namespace StocktakeStockLocation_StockCageComplete.Editor
Public Class BusinessLogic


#Region "Declarations"

    ''' <summary>
    ''' Shared screen context; every member of this class reads and writes screen data only through
    ''' it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Read-only from outside; RefreshState writes it through the auto-property's backing field.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    ''' <summary>
    ''' Set to True by the first Main_RefreshControlPermissions call and never reset here.
    ''' </summary>
    Private mControlPermissionsHaveBeenInitialised As Boolean

#End Region 'Declarations

#Region "Constructors"

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region 'Constructors

#Region "KeyDown Events"

    ''' <summary>
    ''' F7 and F8 move focus through SelectNextControl, passing False and True. F9 and F11 highlight
    ''' Save and Cancel. Alt+S and Alt+C run those buttons' handlers directly.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                Select Case e.KeyCode
                    Case Keys.F7
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    Case Keys.F8
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    Case Keys.F9
                        .Fields.MainSaveButton.Highlight()

                    ' Runs Save only when its current permission is Allow, so the shortcut cannot
                    ' bypass a hidden button; the button is selected first so focus is on it when
                    ' the handler runs.
                    Case Keys.S And e.Alt
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                            _cfg.Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    Case Keys.F11
                        .Fields.MainCancelButton.Highlight()

                    Case Keys.C And e.Alt
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                            _cfg.Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                End Select
            End With

        Catch sde As GALROREN.Common.Structures.ScreenDataException
            ' Both catch branches only record the error; the Finally block then shows the
            ' critical-error screen once, whichever branch set the abort flag.
            _cfg.SetAbortAndClose(sde)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Required routines"

    Public Sub HasPending_TextChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                ' The asterisk marks the answer as required, matching Main_IsValid, which demands
                ' a selection only when HasPending is True.
                If .HasPending = True Then
                    .YNAnswerIDComboBox_Label.Caption = "Mark Pending Assets As Missing?: *"
                Else
                    .YNAnswerIDComboBox_Label.Caption = "Mark Pending Assets As Missing?: "
                End If

            End With
        Catch sde As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Picking an answer counts as an edit, and the refresh re-runs Main_IsValid so
                ' Save switches from hidden to allowed once a value is selected.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DropDown)
            End With
        Catch sde As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Sets modal permissions, which sit alongside the state permissions that RefreshState sets.
    ''' isCurrent is fixed at True here, so Save depends only on validation and Cancel always gets
    ''' its own caption.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields

            Dim isCurrent As Boolean = True
            Dim areValidationControlsValid As Boolean = True
            If Me.Main_IsValid() = False Then areValidationControlsValid = False

            If isCurrent <> mControlPermissionsHaveBeenInitialised Then mControlPermissionsHaveBeenInitialised = isCurrent

            '------------------------------------------------------------------------------------
            ' MainSaveButton
            '------------------------------------------------------------------------------------

            If isCurrent AndAlso areValidationControlsValid Then
                ' Save is hidden, not just disabled, while validation fails.
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hide
            End If

            '------------------------------------------------------------------------------------
            ' MainCancelButton
            '------------------------------------------------------------------------------------

            ' Viewable when:
            '    - always

            ' Enabled when:
            '   - always

            If isCurrent = False Then
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand gives the button its Alt+C mnemonic, the same key KeyDown handles.
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow

        End With
    End Sub

    ''' <summary>
    ''' Returns False only when HasPending is True and no answer is selected in YNAnswerIDComboBox;
    ''' otherwise it returns True.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields

            ' HasPending is a nullable Boolean; when it is Nothing the comparison yields Nothing,
            ' which If treats as False, so no answer is required.
            If .HasPending <> False Then
                If Not .YNAnswerIDComboBox.SelectedValue IsNot Nothing OrElse Not .HasPending.HasValue Then Return False
            End If

            Return True
        End With
    End Function

#End Region

#Region "State"

    ''' <summary>
    ''' The third and fourth State arguments test the flags with GeneralHelpers.ExactMatch against
    ''' False, and the fourth needs both the asset-audit and dispatch-pallet flags to match.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(.StocktakeStockLocationID Is Nothing,
                             .StocktakeStockLocationID IsNot Nothing,
                             GeneralHelpers.ExactMatch(.HasPending, False),
                             GeneralHelpers.ExactMatch(.IsAssetAudit, False) AndAlso GeneralHelpers.ExactMatch(.IsDispatchPalletAssetWithReSort, False))
        End With
    End Function

    ''' <summary>
    ''' Refresh current state of screen
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' State permissions are reset before the new rules are applied, so a control
                ' hidden by an earlier state does not stay hidden.
                .MainSaveButton.ControlPermissions.ResetState()
                .YNAnswerIDComboBox.ControlPermissions.ResetState()
                .YNAnswerIDComboBox_Label.ControlPermissions.ResetState()

                If CurrentState.HasNoPending = True Then .YNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hide

                If CurrentState.HasNoPending = True Then .YNAnswerIDComboBox_Label.ControlPermissions.StatePermissionType = Security.PermissionType.Hide

                ' The combo and label are also hidden for asset audits and for dispatch pallets
                ' with re-sort, even when assets are pending.
                If CurrentState.IsNotAssetAuditOrDispatchPalletWithReSort = False Then .YNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hide

                If CurrentState.IsNotAssetAuditOrDispatchPalletWithReSort = False Then .YNAnswerIDComboBox_Label.ControlPermissions.StatePermissionType = Security.PermissionType.Hide

                ' Nothing takes effect on screen until ApplyPermissionType runs for each control.
                .YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch sde As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each guard in turn ends the save without writing: permission not Allow, binder pre-save
    ''' failing, custom pre-save failing or declined, or the custom method throwing.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim allIsWell As Boolean = True

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Allow Then Exit Sub
            If _cfg.DataBinder.Main_PreSave = False Then Exit Sub

            Try
                ' The custom pre-save shows the confirmation prompt; an optional user message is
                ' shown only when it reports failure.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                If _cfg.CustomMethodResult.Success = False Then
                    If _cfg.CustomMethodResult.HasMessage = True Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                ' An exception in custom code is logged and ends the save; it does not abort the
                ' screen.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            Dim success As Boolean = _cfg.DataBinder.Main_Save()
            If success = True And allIsWell = True Then
                ' Example: with IsCloseOnSave False and IsResetOnSave False, the saved
                ' StocktakeStockLocationID is copied into SpawnParameters and the screen reloads
                ' that record.
                If _cfg.IsCloseOnSave = True Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf _cfg.IsResetOnSave = False Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.StocktakeStockLocationID = .StocktakeStockLocationID
                    _cfg.Refresh()
                End If
            End If
            ' This check is separate from the one above, so with IsResetOnSave True the screen is
            ' re-initialised and refreshed without carrying the saved ID forward.
            If success = True And allIsWell = True And _cfg.IsResetOnSave = True Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With
    End Sub


    ''' <summary>
    ''' Closes without saving and reports Cancel to the dialog's caller.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

#End Region

End Class

End Namespace
