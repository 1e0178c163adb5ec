' Drives an editor dialog. It maps function keys to focus moves and to the Save and Cancel
' buttons, fills read-only name boxes when an ID field changes, and keeps Save enabled only while
' the bound data is dirty. The shared Configuration holds the fields, the data binder, the dialog
' form and the abort flag. Every handler reports errors through SetAbortAndClose. Saving runs
' PreSave, Save and then the CustomMethods post-save hook, and then closes the dialog or
' reinitialises the screen depending on the close and reset flags.
Imports System.Windows.Forms
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Extensions
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common.SecurityFilterLevel
Imports GALROREN.Common.Structures

Namespace StockLocation_HandlingUnit.Editor
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen context passed in by the constructor; every method reaches the fields,
        ''' binder, dialog and abort state through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property
        ''' <summary>
        ''' Holds the last value computed by GetState; only RefreshState updates it.
        ''' </summary>
        Private _currentState As State

        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

        ''' <summary>
        ''' Each key test ends with Exit Sub, so one key press triggers at most one action, checked
        ''' in the order shown.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then ' F7 PROCEED and HIGHLIGHT
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    End If

                    If e.KeyCode = Keys.F8 Then ' F8 GO BACK AND HIGHLIGHT
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    End If

                    '====================================
                    '=== MAIN TAB BUTTONS
                    '====================================

                    If e.KeyCode = Keys.F12 Then ' F12 Main SAVE BUTTON & HIGHLIGHT  
                        ' F12 only highlights the Save button; Alt+S is what actually saves.
                        .Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If

                    ' Here = binds tighter than And, so this reads as Alt held together with the
                    ' key being S.
                    If (e.Alt And e.KeyCode = Keys.S) Then ' ALT S SAVE (CLICK)
                        ' When Save is not Enabled the press is ignored silently, but Exit Sub
                        ' still consumes it.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Select moves focus to the button before the click handler is called
                            ' directly with Nothing sender and args; the handler repeats the
                            ' Enabled check itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    If e.KeyCode = Keys.F11 Then
                        ' F11 only highlights Cancel, mirroring F12 for Save.
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            ' Cancel closes the dialog with DialogResult.Cancel whether or not the
                            ' data is dirty.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch soex As ScreenDataException
                ' Screen data errors carry their own parameter text and user-facing message, which
                ' are forwarded along with the exception.
                _cfg.SetAbortAndClose(soex, soex.Message, soex.ParameterText, soex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This tests the shared flag rather than whether a catch ran, so an abort already
                ' flagged on the configuration is also reported here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Keeps the client name box in step with the ID. Entering a client ID looks up that client
        ''' row and shows its CLIENTNAME, while clearing the ID blanks the name. A failed lookup
        ''' goes through the abort path below.
        ''' </summary>
        Public Sub ConsignmentClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .ConsignmentClientID.HasValue Then
                        .ConsignmentClientNameTextBox.Value = Common.Helpers.APSV.DataLayer.Client.Get(.ConsignmentClientID).GetSingleValue(Of String)(Common.DAL.Silos.Client.Fields.CLIENTNAME)
                    Else
                        .ConsignmentClientNameTextBox.Value = Nothing
                    End If
                End With

            Catch oEx As ScreenDataException
                _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same lookup-or-clear pattern as the client handler, reading LOCATIONNAME for
        ''' the location ID.
        ''' </summary>
        Public Sub LocationID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .LocationID.HasValue Then
                        .LocationNameTextBox.Value = Common.Helpers.APSV.DataLayer.Location.Get(.LocationID).GetSingleValue(Of String)(Common.DAL.Silos.Location.Fields.LOCATIONNAME)
                    Else
                        .LocationNameTextBox.Value = Nothing
                    End If
                End With

            Catch oEx As ScreenDataException
                _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same pattern again, looking the parent ID up in the simple stock-location list
        ''' and showing its STOCKLOCATIONNAME.
        ''' </summary>
        Public Sub ParentStockLocationID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .ParentStockLocationID.HasValue Then
                        .ParentStockLocationNameTextBox.Value = Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.Get(.ParentStockLocationID).GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
                    Else
                        .ParentStockLocationNameTextBox.Value = Nothing
                    End If
                End With

            Catch oEx As ScreenDataException
                _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Editing the count marks the binder dirty first, so the permission refresh that follows
        ''' sees IsDirty True and enables Save.
        ''' </summary>
        Public Sub HandlingUnitCountTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True 'delete this if you do not want to change the dirty flag here
                    Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
                End With

            Catch oEx As ScreenDataException
                _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#Region " RefreshControlPermissions "

        ''' <summary>
        ''' Recomputes Save and Cancel availability from the binder's dirty flag each time it is
        ''' called.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields

                Static isDirtySaved As Boolean
                Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim IsValid As Boolean = True 'insert your IsValid stuff here

                If IsDirty <> isDirtySaved Then 'you can remove these blocks if you are not interested in the IsDirty data
                    isDirtySaved = IsDirty
                End If

                ' IsValid is fixed True, so Save is enabled exactly when the data is dirty; a
                ' clean screen gets DisabledNoUpdate.
                If IsDirty AndAlso IsValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.DisabledNoUpdate
                End If

                ' A clean screen shows the button's default caption, while a dirty one shows
                ' Cancel with the ampersand marking C as its access key, matching the Alt+C
                ' shortcut.
                If Not IsDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays enabled in both cases so the dialog can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End With

        End Sub

#End Region

        ''' <summary>
        ''' Builds a State from two complementary flags: with no StockLocationID it is (True,
        ''' False), with one it is (False, True).
        ''' </summary>
        Protected Function GetState() As State 'If you need something with more functionality than a binary tested you can replace this with an Enum  
            With _cfg.Fields
                Return New State(Not .StockLocationID.HasValue _
                             , .StockLocationID.HasValue _
                                 )
            End With
        End Function

        ''' <summary>
        ''' Stores the fresh state, then resets and reapplies the Save button's permissions.
        ''' </summary>
        Public Sub RefreshState() 'and implement case statements on 'CurrentState' 
            Try
                With _cfg.Fields

                    _currentState = GetState()

                    'create function permissions here
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch oEx As ScreenDataException
                _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The save pipeline runs only when Save is Enabled and PreSave returns True. It then runs
        ''' Save, the close or early refresh, the post-save custom method, and finally the deferred
        ''' reset refresh.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim cancelRollback As Boolean = True
            Dim isTabSuccess As Boolean = True

            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If _cfg.DataBinder.Main_PreSave() Then
                    'Save and exit immediately if there is an error
                    isTabSuccess = _cfg.DataBinder.Main_Save()

                    ' cancelRollback is not changed in this method, so this test rests on Save's
                    ' result alone.
                    If isTabSuccess And cancelRollback Then
                        ' Close-on-save takes precedence, because setting DialogResult on the
                        ' modal dialog ends it. Otherwise, without reset-on-save, the screen is
                        ' reinitialised now, before the post-save hook runs.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                    ' The hook runs even when Save failed and receives isTabSuccess, so it can
                    ' react to either outcome; any message it returns is shown in an OK box.
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isTabSuccess)
                        If (_cfg.CustomMethodResult.HasMessage) Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                    Catch ex As Exception
                        ' An exception from the hook is logged and ends the method, skipping the
                        ' reset-on-save refresh below.
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try
                    If (isTabSuccess And cancelRollback) Then
                        ' Reset-on-save refreshes only after the hook has run, so the hook sees
                        ' the screen as it was saved. If close-on-save is also set, this still
                        ' runs after DialogResult was set.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Cancel is set as the result before closing, so the caller sees the editor was dismissed
        ''' without saving.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class

End Namespace
