' Drives the asset service item editor screen. Control events arrive here and either hand work to
' the screen's custom methods or adjust fields directly, and then the code works out again which
' controls are writable. Each edit marks the DataBinder dirty and calls
' Main_RefreshControlPermissions, which sets the Save and Cancel buttons from dirtiness and
' Main_IsValid. RefreshState then builds a State snapshot from the field values and turns its
' flags into Read or Deny permissions before applying them. Saving runs the DataBinder PreSave
' check, a custom Main_PreSave veto, the save itself and a custom Main_PostSave, then closes,
' rebinds or resets as the configuration says. Most handlers send failures through
' SetAbortAndClose and finish by asking the main form to report a critical screen error when the
' abort flag is set.
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Helpers.ControlHelpers
Imports GALROREN.Common.Helpers.TrafficLightHelper
Imports GALROREN.Common.Constants
Imports GALROREN.Main.Screens.AssetServiceItem_File
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers.ControlHelpers
Imports RalnoRo.WinForms.Helpers.MessageBoxHelper

Namespace AssetServiceItem.Editor



''' <summary>
''' Apart from _currentState and a Static local in Main_RefreshControlPermissions, every value this
''' class reads or writes lives on the Configuration passed to the constructor: fields, DataBinder,
''' custom methods, dialog form and the abort flags.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor and, being ReadOnly, never replaced; every handler reaches the
    ''' screen's controls, binder and custom code through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds whatever RefreshState last built and stays at its default until the first RefreshState
    ''' call.
    ''' </summary>
    Private _currentState As State

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Hands out the last snapshot without rebuilding it, so call RefreshState first when the
    ''' values must match the current fields.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

#Region " Field Level Event Handlers - Add Other Fields Here "

    Public Sub MAIN_EDITASSETSERVICEITEM_FILEBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim _f = _cfg.Fields
        ' Opens the item-file editor as a dialog and spawns it with this screen's
        ' AssetServiceItemID, so it works on the same item. When OpenDialog returns, the screen
        ' reloads through Refresh only if the DataBinder has no pending edits, which leaves
        ' changes the user has not saved in place.
        App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.AssetServiceItem_File.Editor.Configuration), New GALROREN.Main.Screens.AssetServiceItem_File.Editor.SpawnParameters With {.AssetServiceItemID = _cfg.Fields.AssetServiceItemID})

        ' Refresh the screen if required
        If Not _cfg.DataBinder.IsDirty Then
            _cfg.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' On Click of PrevItemButton
    ''' The custom method 'Main_EditAssetServiceItem_PrevButton_Click' is called
    ''' This is a Non-Standard Button
    ''' </summary>
    Public Sub Main_EditAssetServiceItem_PrevButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim _f = _cfg.Fields
        Try
            ' Prev navigation lives entirely in the custom method. Its result replaces whatever
            ' the last custom call left on _cfg.CustomMethodResult, and only its user message is
            ' used here.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_EditAssetServiceItem_PrevButton_Click(sender, e)
            If _cfg.CustomMethodResult.HasMessage Then
                ShowOK(_cfg.CustomMethodResult.UserMessage)
            End If
        Catch ex As Exception
            ' A failure here is only logged. Unlike the field handlers below, it never sets the
            ' abort flag, so the screen stays open.
            MainForm.LogCustomMethodException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' On Click of NextItemButton
    ''' The custom method 'Main_EditAssetServiceItem_NextButton_Click' is called
    ''' This is a Non-Standard Button
    ''' </summary>
    Public Sub Main_EditAssetServiceItem_NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim _f = _cfg.Fields
        Try
            ' Same pattern as the previous button. RefreshState denies this button whenever the
            ' state reports a missing software code, cannibalise answer, notes, repair answer, SIM
            ' IMEI No, test result text or failure code.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_EditAssetServiceItem_NextButton_Click(sender, e)
            If _cfg.CustomMethodResult.HasMessage Then
                ShowOK(_cfg.CustomMethodResult.UserMessage)
            End If
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' On Click of ShowFailureCategoryButton
    ''' The custom method 'Main_ShowFailureCategoryButton_Click' is called
    ''' This is a Non-Standard Button
    ''' </summary>
    Public Sub Main_ShowFailureCategoryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim _f = _cfg.Fields
        Try
            ' Same delegate-and-log pattern as the navigation buttons; any message the custom
            ' method returns is shown in an OK box.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ShowFailureCategoryButton_Click(sender, e)
            If _cfg.CustomMethodResult.HasMessage Then
                ShowOK(_cfg.CustomMethodResult.UserMessage)
            End If
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Handles the screen's built-in function-key shortcuts, then passes the same key event to the
    ''' custom KeyDown so project code can add its own keys.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                ' The branches exclude each other. F7 and F8 move focus through
                ' _cfg.SelectNextControl with the direction flag flipped, F12 and F11 only
                ' highlight Save or Cancel, and Alt+S and Alt+C press them. Because = binds
                ' tighter than And, e.Alt And e.KeyCode = Keys.S reads as "Alt held and key S".
                If e.KeyCode = Keys.F7 Then
                    ' Set focus to the next control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    ' Set focus to next preceding control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' Highlight the save button
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Save alt+S
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        ' Save is selected first so that focus leaves the field being edited
                        ' before the save runs. The click is then simulated with Nothing for
                        ' sender and arguments, and Main_PreSave and Main_PostSave receive those
                        ' Nothing values.
                        _cfg.Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    ' Highlight the Cancel button
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' Cancel alt+C
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        ' Cancel is pressed only with Write permission here, while
                        ' CancelButton_Click checks nothing itself, so the permission test must
                        ' stay in this branch.
                        _cfg.Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch dx As ScreenDataException
            ' A ScreenDataException carries its parameter text and user message into
            ' SetAbortAndClose; any other exception is passed bare. The Finally then checks
            ' IsAbortAndClose, which custom code may also set without throwing, and hands the
            ' screen to ScreenCriticalError. Every handler below that has this Try shape works the
            ' same way.
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
        Try
            ' Runs after the built-in Try block, abort check included, has finished. Its failures
            ' are only logged and never abort the screen.
            _cfg.CustomMethods.KeyDown(e)
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' User has pressed enter key on CompositeFailureCodeTextBox
    ''' </summary>
    Public Sub CompositeFailureCodeTextBox_EnterKeyPressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The same custom EnterKeyPressed serves both Enter handlers, and sender is the only
            ' thing that tells the two calls apart.
            _cfg.CustomMethods.EnterKeyPressed(sender, e)
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has pressed enter key on RepairSuccessYNAnswerIDComboBox
    ''' </summary>
    Public Sub RepairSuccessYNAnswerIDComboBox_EnterKeyPressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Unlike the custom navigation buttons, an exception from EnterKeyPressed aborts the
            ' screen through the shared handling instead of only being logged.
            _cfg.CustomMethods.EnterKeyPressed(sender, e)
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of IsCannibalisePartsReq.
    ''' </summary>
    Public Sub IsCannibalisePartsReq_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' IsCannibalisePartsReq is nullable, since Main_IsValid tests HasValue on it, and
                ' VB treats Nothing as False in an If. So True gives "Cannibalise Parts?: *",
                ' while False or an unknown requirement gives the caption with no asterisk.
                If .IsCannibalisePartsReq Then
                    ' the field is required - add asterisk to label
                    .CannibalisePartsYNAnswerIDComboBox_Label.Caption = "Cannibalise Parts?: *"
                Else
                    ' the field is not required
                    .CannibalisePartsYNAnswerIDComboBox_Label.Caption = "Cannibalise Parts?: "
                End If
            End With
            ' GetState reads IsCannibalisePartsReq, so the state is rebuilt to pick up the new
            ' requirement for the combo box and the Next button.
            RefreshState()
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of IsPass.
    ''' </summary>
    Public Sub IsPass_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Not applied to Nothing stays Nothing, which If treats as False. So only an
                ' explicit IsPass of False clears the SIM IMEI No; True or an unknown value leaves
                ' the entered number alone.
                If Not .IsPass Then
                    ' if a Fail then remove the SIM IMEI No value
                    .SIMIMEINoTextBox.Value = Nothing
                End If
            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of IsSIMIMEINoReq.
    ''' </summary>
    Public Sub IsSIMIMEINoReq_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Same nullable handling as the cannibalise label: Nothing shows no asterisk, just
                ' as Main_IsValid lets an unknown requirement pass.
                If .IsSIMIMEINoReq Then
                    ' the field is required - add asterisk to label
                    .SIMIMEINoTextBox_Label.Caption = "SIM IMEI No: *"
                Else
                    ' the field is not required
                    .SIMIMEINoTextBox_Label.Caption = "SIM IMEI No: "
                End If
                ' GetState combines IsSIMIMEINoReq with the text box value, so the state is
                ' rebuilt after the label changes.
                RefreshState()
            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of CannibalisePartsYNAnswerIDComboBox.
    ''' </summary>
    Public Sub CannibalisePartsYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' IsDirty is set by hand as soon as the selection moves.
                ' Main_RefreshControlPermissions reads it to decide whether Save can be written
                ' and whether Cancel shows "&Cancel".
                _cfg.DataBinder.IsDirty = True

                ' The order matters. The modal Save permission is set first, and RefreshState
                ' applies MainSaveButton's permissions as its last step, which puts the new modal
                ' value into effect together with the state rules.
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of CompositeFailureCodeTextBox.
    ''' </summary>
    Public Sub CompositeFailureCodeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' Clearing the failure code also clears the repair answer. RefreshState makes the
                ' repair combo read-only under HasNoCompositeFailureCode, so without this an
                ' answer would be left in a box the user can no longer change.
                If .CompositeFailureCodeTextBox.Value Is Nothing Then
                    .RepairSuccessYNAnswerIDComboBox.SelectedValue = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                ' Both permission passes follow, so the repair combo's new read-only state and
                ' Save's dirty state appear together.
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of NotesTextBox.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' GetState recomputes its flag for a composite critical fail with empty notes from
                ' the new text, so the notes feed the Next button's Deny rules.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of PostTestResultTextTextBox.
    ''' </summary>
    Public Sub PostTestResultTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' GetState's flag for a differing test result with no post-test text depends on
                ' this box, so the state is rebuilt on every text change.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of PreTestResultTextTextBox.
    ''' </summary>
    Public Sub PreTestResultTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' The pre-test text feeds the matching flag for a differing test result with no
                ' pre-test text, the same way as the post-test box.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of RepairSuccessYNAnswerIDComboBox.
    ''' </summary>
    Public Sub RepairSuccessYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' GetState looks at this selection only when the item is both repairable and
                ' failed, so in other states a change here alters only the dirty flag and Save.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of SIMIMEINoTextBox.
    ''' </summary>
    Public Sub SIMIMEINoTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' Each change runs Main_IsValid again through Main_RefreshControlPermissions.
                ' Clearing the box while IsSIMIMEINoReq is True therefore turns Save to Deny.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' User has changed value of SoftwareCodeTextBox.
    ''' </summary>
    Public Sub SoftwareCodeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' The software code counts only when HasSoftwareCode is True; GetState then flags
                ' the box as missing while its Value is Nothing.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()

            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The CompositeFailureCodeTextBox control is about to lose focus.
    ''' The inbuilt code 'CalcProcessed' is called
    ''' </summary>
    ''' <remarks>Use the TextBox.HasTextChanged property to determine if the 
    ''' Text property has changed against its original value. This 
    ''' is much better than simply checking the IsDirty property on the 
    ''' DataBinder object see comments on IsDirty property for more
    ''' information.</remarks>
    Public Sub CompositeFailureCodeTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' HasTextChanged compares against the text remembered at the last ResetPrevText.
                ' Leaving the box without editing it therefore skips CalcProcessed.
                If .CompositeFailureCodeTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcProcessed(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        ' A data error reported in CalcProcessed's result is thrown here, so it
                        ' reaches the same abort path, with the result's details, as an exception
                        ' thrown inside the custom method.
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    ' The reset runs only when CalcProcessed reported no data error, so after an
                    ' abort the text still counts as changed.
                    .CompositeFailureCodeTextBox.ResetPrevText()
                End If
            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' The PostTestResultTextTextBox control is about to lose focus.
    ''' The inbuilt code 'CalcProcessed' is called
    ''' </summary>
    ''' <remarks>Use the TextBox.HasTextChanged property to determine if the 
    ''' Text property has changed against its original value. This 
    ''' is much better than simply checking the IsDirty property on the 
    ''' DataBinder object see comments on IsDirty property for more
    ''' information.</remarks>
    Public Sub PostTestResultTextTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' All three Validated handlers share the same CalcProcessed custom method and pass
                ' it the control that lost focus as sender.
                If .PostTestResultTextTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcProcessed(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .PostTestResultTextTextBox.ResetPrevText()
                End If
            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' The PreTestResultTextTextBox control is about to lose focus.
    ''' The inbuilt code 'CalcProcessed' is called
    ''' </summary>
    ''' <remarks>Use the TextBox.HasTextChanged property to determine if the 
    ''' Text property has changed against its original value. This 
    ''' is much better than simply checking the IsDirty property on the 
    ''' DataBinder object see comments on IsDirty property for more
    ''' information.</remarks>
    Public Sub PreTestResultTextTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' An edit to the pre-test text runs the same recalculation, and the remembered
                ' text is reset the same way.
                If .PreTestResultTextTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcProcessed(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                    .PreTestResultTextTextBox.ResetPrevText()
                End If
            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Refresh the permissions on the Main Tab
    ''' </summary>
    ''' <remarks>Called from the RuntimeStart and control event handlers</remarks>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        Static _prevBusinessLogicMethodsIsDirty As Boolean
        Dim _f = _cfg.Fields
        ' Save is writable only when there are unsaved edits and Main_IsValid passes. Dirty with a
        ' required SIM IMEI No missing gives Deny, and a clean record gives Deny even when it is
        ' valid.
        Dim _dirty As Boolean = _cfg.DataBinder.IsDirty
        Dim _dataValid As Boolean = True

        ' Check the data is valid
        If Not Me.Main_IsValid Then
            _dataValid = False
        End If

        ' The state has changed 
        If _dirty <> _prevBusinessLogicMethodsIsDirty Then
            _prevBusinessLogicMethodsIsDirty = _dirty
        End If

        ' Save button
        If _dirty AndAlso _dataValid Then
            _f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        Else
            _f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If
        ' With no edits the Cancel button gets its configured caption back. Once the record is
        ' dirty it reads "&Cancel", which matches the Alt+C shortcut handled in KeyDown.
        If Not _dirty Then
            _f.MainCancelButton.ResetCaption()
        Else
            ' Change to cancel when dirty
            _f.MainCancelButton.Caption = "&Cancel"
        End If
        ' Cancel's modal permission is Write in every case, so neither unsaved edits nor invalid
        ' data block leaving the screen.
        _f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write

    End Sub

    '' <summary>
    '' Validates the current state of the fields on this screen
    '' </summary>

    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            ' Validate mandatory fields where control is visible
            If (Not .IsCannibalisePartsReq.HasValue OrElse .IsCannibalisePartsReq) AndAlso .CannibalisePartsYNAnswerIDComboBox.SelectedValue Is Nothing AndAlso .IsCannibalisePartsReq.HasValue Then
                Return False
            End If
            ' The SIM IMEI No check follows the same three cases, testing the text box Value
            ' against Nothing instead of a combo selection.
            If (Not .IsSIMIMEINoReq.HasValue OrElse .IsSIMIMEINoReq) AndAlso .SIMIMEINoTextBox.Value Is Nothing AndAlso .IsSIMIMEINoReq.HasValue Then
                Return False
            End If
            Return True
        End With

    End Function


#Region " State "

    Protected Function GetState() As GALROREN.Main.Screens.AssetServiceItem.Editor.State
        With _cfg.Fields
            ' The 26 flags are passed by position and are all Boolean, so swapping two arguments
            ' still compiles but gives the State wrong values; a new flag must sit at the position
            ' of its State constructor parameter. The fourth argument is True only when there is
            ' no NextAssetServiceItemID and no unsaved edit.
            Return New State(Not .AssetServiceItemID.HasValue, .AssetServiceItemID.HasValue, .CompositeFailureCodeTextBox.Value Is Nothing, Not .NextAssetServiceItemID.HasValue AndAlso Not _cfg.DataBinder.IsDirty, Not .PrevAssetServiceItemID.HasValue, ExactMatch(.HasSoftwareCode, False), ExactMatch(.HasSoftwareCode, True) AndAlso .SoftwareCodeTextBox.Value Is Nothing, ExactMatch(.IsCannibalisePartsReq, True) AndAlso .CannibalisePartsYNAnswerIDComboBox.SelectedValue Is Nothing, ExactMatch(.IsCompositeCriticalFail, True) AndAlso .NotesTextBox.Value Is Nothing, ExactMatch(.IsDestructionApproved, True), ExactMatch(.IsDispatchApproved, True), ExactMatch(.IsCriticalFail, False) OrElse ExactMatch(.IsAutoDestructionApprovedOnCriticalFail, False) OrElse ExactMatch(.IsCannibaliseParts, False), ExactMatch(.IsFail, False), ExactMatch(.IsPass, False), ExactMatch(.IsProcessed, False), ExactMatch(.IsRepairable, False), ExactMatch(.IsNotSIMRecoveryOrReplacement, True), ExactMatch(.IsTestResultDiff, False), ExactMatch(.IsProcessingLocked, True), ExactMatch(.IsRepairable, True) AndAlso ExactMatch(.IsFail, True) AndAlso .RepairSuccessYNAnswerIDComboBox.SelectedValue Is Nothing, ExactMatch(.IsSIMIMEINoReq, True) AndAlso .SIMIMEINoTextBox.Value Is Nothing, ExactMatch(.IsTestResultDiff, True), ExactMatch(.IsTestResultDiff, True) AndAlso .PostTestResultTextTextBox.Value Is Nothing, ExactMatch(.IsTestResultDiff, True) AndAlso .PreTestResultTextTextBox.Value Is Nothing, ExactMatch(.IsTransferred, True), ExactMatch(.IsTestResultDiff, False) AndAlso .CompositeFailureCodeTextBox.Value Is Nothing)
        End With
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields

                ' Get the current state
                _currentState = GetState()

                ' Unset the state permissions for all controls.
                .MainSaveButton.ControlPermissions.ResetState()
                ' The reset list and the apply list below name the same twelve controls, and every
                ' control a rule touches is in both. Keep them in step when adding a control.
                .CannibalisePartsYNAnswerIDComboBox.ControlPermissions.ResetState()
                .CompositeFailureCodeTextBox.ControlPermissions.ResetState()
                .NotesTextBox.ControlPermissions.ResetState()
                .PostTestResultTextTextBox.ControlPermissions.ResetState()
                .PreTestResultTextTextBox.ControlPermissions.ResetState()
                .RepairSuccessYNAnswerIDComboBox.ControlPermissions.ResetState()
                .SIMIMEINoTextBox.ControlPermissions.ResetState()
                .SoftwareCodeTextBox.ControlPermissions.ResetState()
                .Main_EditAssetServiceItem_PrevButton.ControlPermissions.ResetState()
                .Main_EditAssetServiceItem_NextButton.ControlPermissions.ResetState()
                .Main_EditAssetServiceItem_FileButton.ControlPermissions.ResetState()

                '
                ' Now work out preferences
                '
                If _currentState.IsDispatchApproved Then _cfg.Fields.CannibalisePartsYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                ' Rules only ever restrict, and all rules for one control set the same value: Read
                ' for the fields and Save, Deny for the Prev, Next and File buttons. Their order
                ' therefore does not matter, and any single match is enough.
                If _currentState.IsNotCriticalFailOrIsNotAutoDestructionApprovedOrIsNotCannibaliseParts Then _cfg.Fields.CannibalisePartsYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.CannibalisePartsYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                ' For example, when test results differ the failure code becomes read-only, while
                ' the pre- and post-test boxes stay open because they are made Read by
                ' IsNotTestResultDiff instead.
                If _currentState.IsDestructionApproved Then _cfg.Fields.CompositeFailureCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDispatchApproved Then _cfg.Fields.CompositeFailureCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsProcessingLocked Then _cfg.Fields.CompositeFailureCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTestResultDiff Then _cfg.Fields.CompositeFailureCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.CompositeFailureCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDispatchApproved Then _cfg.Fields.NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsNotProcessed Then _cfg.Fields.NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDestructionApproved Then _cfg.Fields.PostTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDispatchApproved Then _cfg.Fields.PostTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsNotTestResultDiff Then _cfg.Fields.PostTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsProcessingLocked Then _cfg.Fields.PostTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.PostTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDestructionApproved Then _cfg.Fields.PreTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDispatchApproved Then _cfg.Fields.PreTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsNotTestResultDiff Then _cfg.Fields.PreTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsProcessingLocked Then _cfg.Fields.PreTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.PreTestResultTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                ' The repair combo stays editable only when none of its seven rules match:
                ' HasNoCompositeFailureCode, IsNotFail, IsNotRepairable and the destruction,
                ' dispatch, lock and transfer flags must all be False.
                If _currentState.HasNoCompositeFailureCode Then _cfg.Fields.RepairSuccessYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDestructionApproved Then _cfg.Fields.RepairSuccessYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDispatchApproved Then _cfg.Fields.RepairSuccessYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsNotFail Then _cfg.Fields.RepairSuccessYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsNotRepairable Then _cfg.Fields.RepairSuccessYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsProcessingLocked Then _cfg.Fields.RepairSuccessYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.RepairSuccessYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDispatchApproved Then _cfg.Fields.SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsNotPass Then _cfg.Fields.SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsNotSIMRecoveryOrReplacement Then _cfg.Fields.SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsProcessingLocked Then _cfg.Fields.SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.HasNoSoftwareCode Then _cfg.Fields.SoftwareCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDestructionApproved Then _cfg.Fields.SoftwareCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsDispatchApproved Then _cfg.Fields.SoftwareCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsProcessingLocked Then _cfg.Fields.SoftwareCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.SoftwareCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                ' Save becomes Read only through dispatch approval or transfer; its
                ' dirty-and-valid test lives in the modal permission set by
                ' Main_RefreshControlPermissions.
                If _currentState.IsDispatchApproved Then _cfg.Fields.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.IsTransferred Then _cfg.Fields.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
                If _currentState.HasNoPrevAssetServiceItemID Then _cfg.Fields.Main_EditAssetServiceItem_PrevButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                ' Next has nine Deny rules, one for no next item and eight for missing required
                ' entries. Prev is denied only when there is no previous item.
                If _currentState.HasNoNextAssetServiceItemID Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.HasSoftwareCodeandHasNoSoftwareCode Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.IsCannibalisePartsReqAndHasNoCannibaliseParts Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.IsCompositeCriticalFailAndHasNoNotes Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.IsRepairableAndIsFailAndHasNoRepairSucessYNAswer Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.IsSIMIMEINoReqAndHasNoSIMIMEINo Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.IsTestResultDiffAndHasNoPostTestResult Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.IsTestResultDiffAndHasNoPreTestResult Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.NotIsTestResultDiffAndHasNoCompositeFailureCode Then _cfg.Fields.Main_EditAssetServiceItem_NextButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                If _currentState.IsNotProcessed Then _cfg.Fields.Main_EditAssetServiceItem_FileButton.ControlPermissions.StatePermissionType = PermissionType.Deny

                ' Apply state permissions for all controls
                .CannibalisePartsYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .CompositeFailureCodeTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .PostTestResultTextTextBox.ControlPermissions.ApplyPermissionType()
                .PreTestResultTextTextBox.ControlPermissions.ApplyPermissionType()
                .RepairSuccessYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SIMIMEINoTextBox.ControlPermissions.ApplyPermissionType()
                .SoftwareCodeTextBox.ControlPermissions.ApplyPermissionType()
                .Main_EditAssetServiceItem_PrevButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAssetServiceItem_NextButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAssetServiceItem_FileButton.ControlPermissions.ApplyPermissionType()
                ' Save is applied last, after both its modal permission and its state rules are in
                ' place.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch dx As ScreenDataException
            _cfg.SetAbortAndClose(dx, dx.Message, dx.ParameterText, dx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Abort and close screen if set from custom code.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " OK and Cancel Buttons "

    ''' <summary>
    ''' The OK button has been clicked - Added a command on OK Button with a custom method 'Main_PreSave'. Transaction and After transaction options selected on 
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim _cancel As Boolean = True
        Dim _success As Boolean = True

        With _cfg.Fields
            ' This test guards every caller, the Alt+S shortcut included, so a Save button without
            ' Write permission exits before any save work.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Write Then Exit Sub ' On Save Permissions
            ' Check there are changes to save and call PreSave event
            If Not _cfg.DataBinder.Main_PreSave Then
                Exit Sub
            Else
                Try
                    ' A custom Main_PreSave that returns Success = False vetoes the save and shows
                    ' its message if there is one. An exception from it is logged and likewise
                    ' stops before Main_Save runs.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                ' Save the parent record (Transaction - Yes)
                _success = _cfg.DataBinder.Main_Save()
                ' After a successful save, IsCloseOnSave sets the dialog result to OK. Otherwise,
                ' unless IsResetOnSave is set, the screen is rebound to the AssetServiceItemID now
                ' in the fields: IsInitialised is cleared, the ID is copied into SpawnParameters
                ' and Refresh is called.
                If _success And _cancel Then
                    'Close screen with OK result
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        ' Bind parent record of screen and stay on screen (IsResetOnSave and not _isCloseOnSave)
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.AssetServiceItemID = .AssetServiceItemID
                        _cfg.Refresh()
                    End If
                End If

                ' Call PostSave method
                Try
                    ' Main_PostSave runs after any close or rebind above. If it throws, the
                    ' exception is logged and the reset below is skipped.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, _success)
                    If _cfg.CustomMethodResult.HasMessage Then
                        ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                ' With IsResetOnSave the screen reinitialises using the existing SpawnParameters,
                ' unlike the rebind above, which first copies in the saved ID. If IsCloseOnSave is
                ' also set, both the OK result and this reset happen.
                If _success And _cancel Then
                    ' Bind parent record of screen and stay on screen (IsResetOnSave)
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End If
        End With

    End Sub
    ''' <summary>
    ''' The Cancel button has been clicked
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Sets the Cancel result and closes at once without checking for unsaved edits; the
            ' only permission check for Cancel is in the KeyDown shortcut.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

#End Region

    Friend Sub ApplyTrafficLight()

#Region "TrafficLights"

        ' Each box first gets an empty fore colour and the None background, and these are
        ' overridden only when CompositeTrafficLightID has a value, so a missing ID does not keep
        ' the last colours. The status and full name boxes get identical treatment.
        With _cfg.Fields

            ' status name
            .AssetServiceItemStatusNameTextBox.ForeColor = System.Drawing.Color.Empty
            .AssetServiceItemStatusNameTextBox.ReadOnlyBackColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(GALROREN.Common.DAL.Constants.Enums.TrafficLight.None)
            If .CompositeTrafficLightID.HasValue Then
                .AssetServiceItemStatusNameTextBox.ForeColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.CompositeTrafficLightID.Value)
                .AssetServiceItemStatusNameTextBox.ReadOnlyBackColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.CompositeTrafficLightID.Value)
            End If
            .AssetServiceItemStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            ' full name
            .ServiceItemFullNameTextBox.ForeColor = System.Drawing.Color.Empty
            .ServiceItemFullNameTextBox.ReadOnlyBackColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(GALROREN.Common.DAL.Constants.Enums.TrafficLight.None)
            If .CompositeTrafficLightID.HasValue Then
                .ServiceItemFullNameTextBox.ForeColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.CompositeTrafficLightID.Value)
                .ServiceItemFullNameTextBox.ReadOnlyBackColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.CompositeTrafficLightID.Value)
            End If
            .ServiceItemFullNameTextBox.ControlPermissions.ApplyPermissionType()
        End With

#End Region

    End Sub


End Class

End Namespace
