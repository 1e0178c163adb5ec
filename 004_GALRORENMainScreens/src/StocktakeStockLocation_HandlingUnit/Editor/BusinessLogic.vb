' Editor logic for a dialog that links a stocktake to a handling-unit stock location, with every
' step working through the shared configuration object's fields, data binder and dialog form.
' Choosing a handling-unit location looks up its location, name and cage count, then rebuilds the
' stocktake combo box, which is loaded only once both location and stocktake type are known.
' Picking a stocktake marks the binder dirty and refreshes the save and cancel button permissions.
' Saving runs pre-save, save, then a totals recalculation for the chosen stocktake, and only after
' that closes or reinitialises the screen.
Option Explicit On
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace StocktakeStockLocation_HandlingUnit.Editor
''' <summary>
''' Holds no screen data of its own; all field values, permissions and dialog state are read from
''' and written to the configuration passed in.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared with the fields, data binder and dialog, so every handler here changes the same
    ''' screen state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus from the active control in opposite directions, F12 and F11 only
    ''' highlight the save and cancel buttons, and Alt+S and Alt+C run the matching click handlers.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            Try
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub

                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub

                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub

                ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                    ' The keyboard shortcut gets the same permission gate as a mouse click, so a
                    ' disabled or hidden save button cannot be fired from the keyboard.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.SendEvents Then
                        ' Focus moves to the button before its handler runs, matching what a mouse
                        ' click would do.
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub

                ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.SendEvents Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                End If
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own parameter text and user message, which are
                ' passed on; any other exception is recorded with only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally
                ' Finally still runs after the Exit Sub in either Catch, so a set abort flag
                ' always reaches the main form's critical-error handling.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Does the same work as LocationID_TextChanged, because the stocktake list depends on both the
    ''' location and the stocktake type.
    ''' </summary>
    Public Sub StocktakeTypeID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg
            Try
                With .Fields
                    ' Clearing the selection first keeps a stocktake picked for the previous
                    ' location or type from surviving the change.
                    .StocktakeIDComboBox.SelectedValue = Nothing
                    If .LocationID.HasValue And .StocktakeTypeID.HasValue Then
                        .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.SendEvents
                        ' The fetched list is kept in SCREENDATA so the combo box is bound to the
                        ' cached result rather than to a fresh query.
                        SCREENDATA.StocktakeIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.Get(.LocationID, .StocktakeTypeID)
                        ' A failed fetch is turned into a ScreenDataException, which the Catch
                        ' below converts into an abort and close of the screen.
                        If Not SCREENDATA.StocktakeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StocktakeIDComboBox_CACHEITEM, False, False)

                        ' Events are suppressed while items are loaded so that filling the list
                        ' does not fire SelectedValueChanged and mark the record dirty.
                        WFSV.IsSuppressEvents = True
                        .StocktakeIDComboBox.Initialize(SCREENDATA.StocktakeIDComboBox_CACHEITEM.Data, Stocktake_SimpleList.Fields.STOCKTAKEID, Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' With either value missing there is nothing to list, so the combo box is
                        ' hidden rather than left empty.
                        .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Each lookup below fetches the handling-unit location record again by its ID and reads one
    ''' field from it.
    ''' </summary>
    Public Sub HandlingUnitStockLocationID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg
            Try
                With .Fields
                    If .HandlingUnitStockLocationID.HasValue Then
                        .LocationID = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.Get(.HandlingUnitStockLocationID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.LOCATIONID, True)
                    Else
                        ' Clearing the handling unit also clears the location, so the call below
                        ' hides the stocktake combo box.
                        .LocationID = Nothing
                    End If
                    ' Called directly so the stocktake list is rebuilt for the new location before
                    ' the name and cage count are filled in. For example, a unit whose location is
                    ' 5 with a stocktake type already chosen reloads the stocktakes for location
                    ' 5.
                    LocationID_TextChanged(sender, e)
                    If .HandlingUnitStockLocationID.HasValue Then
                        .HandlingUnitStockLocationNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.Get(.HandlingUnitStockLocationID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.STOCKLOCATIONNAME, True)
                    Else
                        .HandlingUnitStockLocationNameTextBox.Value = Nothing
                    End If
                    If .HandlingUnitStockLocationID.HasValue Then
                        .StockCageCountTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.Get(.HandlingUnitStockLocationID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.STOCKCAGECOUNT, True)
                    Else
                        .StockCageCountTextBox.Value = Nothing
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    Public Sub LocationID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg
            Try
                With .Fields
                    .StocktakeIDComboBox.SelectedValue = Nothing
                    If .LocationID.HasValue And .StocktakeTypeID.HasValue Then
                        .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.SendEvents
                        SCREENDATA.StocktakeIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.Get(.LocationID, .StocktakeTypeID)
                        If Not SCREENDATA.StocktakeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StocktakeIDComboBox_CACHEITEM, False, False)

                        WFSV.IsSuppressEvents = True
                        .StocktakeIDComboBox.Initialize(SCREENDATA.StocktakeIDComboBox_CACHEITEM.Data, Stocktake_SimpleList.Fields.STOCKTAKEID, Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Any change of stocktake counts as an edit, so the save button can become available straight
    ''' away.
    ''' </summary>
    Public Sub StocktakeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg
            Try
                With .Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

#Region "Main_RefreshControlPermissions"

    ''' <summary>
    ''' Save is enabled only while the binder is dirty, since isValid is never set to False here.
    ''' The cancel button always stays usable: it shows "&amp;Cancel", with Alt+C as its access key,
    ''' while there are unsaved changes, and its reset caption otherwise.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        '--------------------------------------------------------------------------------------------------------------------
        Static lastIsDirty As Boolean
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True
            If isDirty <> lastIsDirty Then
                lastIsDirty = isDirty
            End If

            ' Example: after a stocktake is picked, IsDirty is True, so save gets SendEvents;
            ' after a reinitialise that clears IsDirty, save falls back to Disabled.
            If isDirty AndAlso isValid <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.SendEvents
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.SendEvents

        End With
    End Sub

#End Region

    ''' <summary>
    ''' The first flag is True for a record that has no StocktakeStockLocationID yet, and the second
    ''' is True for one that is already stored.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .StocktakeStockLocationID.HasValue,
                             .StocktakeStockLocationID.HasValue)
        End With
    End Function

    Private _currentState As State

    ''' <summary>
    ''' Recomputes the cached state and re-applies the save button's permissions so they reflect
    ''' whether the record is new or existing.
    ''' </summary>
    Public Sub RefreshState()
        With _cfg
            Try
                With .Fields
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns the state captured by the last RefreshState call, not one worked out from the
    ''' current field values.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#Region "MainSaveButton"

        ''' <summary>
        ''' Nothing happens unless the save button currently allows events, which also covers the
        ''' Alt+S path. Pre-save must return True before Main_Save is tried.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            '-----------------------------------------------------------------------------------------------------------
            Dim isContinue As Boolean = True
            Dim isSaved As Boolean = False
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.SendEvents Then
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()
                    If saveResult Then isSaved = True
                    ' Setting DialogResult to OK is what closes the dialog when close-on-save is
                    ' on. isContinue is never cleared, so this depends only on the save result.
                    If saveResult And isContinue Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        End If
                    End If
                    ' PostSave runs after a successful save even when the dialog is about to close
                    ' with OK. It runs before any refresh so that the recalculation
                    ' reads the stocktake selected at save time.
                    If isSaved Then _cfg.BusinessLogic.PostSave()
                    ' The screen is reinitialised when reset-on-save is on or the dialog stays
                    ' open. Example: close-on-save True and reset-on-save False means OK is set,
                    ' PostSave runs, and there is no refresh.
                    If saveResult And isContinue Then
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        ElseIf Not _cfg.IsCloseOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End If
        End Sub

#End Region

#Region "CancelButton"

    ''' <summary>
    ''' Closes with Cancel whether or not there are unsaved changes; nothing is saved or checked
    ''' first.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            '-----------------------------------------------------------------------------------------------------------
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region

    ''' <summary>
    ''' Recalculates totals for the stocktake currently selected in the combo box. On failure only
    ''' non-validation errors are logged, but the user is always shown the message, and False is
    ''' returned. The save handler ignores this result, so a failed recalculation neither undoes the
    ''' save nor stops the close or refresh.
    ''' </summary>
    Friend Function PostSave() As Boolean
        With _cfg.Fields
            Dim r As ProcResult
            Dim isSuccess As Boolean = True
            r = APSV.DataLayer.Stocktake_CalcTotals.Execute(.StocktakeIDComboBox.SelectedValue, False, Nothing)
            If Not r.Success Then
                isSuccess = False
                If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
                Helpers.MessageBoxHelper.ShowOK(r.UserErrorMessage, False)
            End If
            Return isSuccess
        End With
    End Function

End Class
End Namespace
