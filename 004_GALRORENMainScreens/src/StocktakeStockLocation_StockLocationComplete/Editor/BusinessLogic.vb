' Drives the editor dialog that completes a stocktake for one stock location: it maps shortcut
' keys to the save and cancel buttons, sets their permissions, records the screen state and runs
' the save sequence. Every member reaches the form, fields, data binder, custom methods and spawn
' parameters through the Configuration given to the constructor. A save runs the data binder's
' pre-save check, then the custom pre-save hook, then the data save, and finally closes, reloads
' or resets the screen according to configuration flags. KeyDown and RefreshState turn any
' exception into an abort-and-close on the configuration, then hand it to MainForm.
Imports RalnoRo.WinForms.Helpers


Namespace StocktakeStockLocation_StockLocationComplete.Editor

Public Class BusinessLogic

#Region "Construction & Destruction"


    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set by RefreshState from GetState and stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

#End Region


#Region "Public Routines"


    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The Alt+S and Alt+C shortcuts run the save and cancel handlers only when the matching button
    ''' currently has FullAccess, so the keyboard cannot act on a button the user could not click.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try
            With _cfg
                If e.KeyCode = Windows.Forms.Keys.F7 Then .SelectNextControl(.Screen.ActiveControl, False)
                If e.KeyCode = Windows.Forms.Keys.F8 Then .SelectNextControl(.Screen.ActiveControl, True)
                If e.KeyCode = Windows.Forms.Keys.F12 Then .Fields.MainSaveButton.Highlight()
                If e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                        .Fields.MainSaveButton.Select()
                        ' Called through the configuration's BusinessLogic reference with Nothing
                        ' for sender and e. The save handler only forwards these arguments to the
                        ' custom pre-save hook, which does not read them.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                End If
                If e.KeyCode = Windows.Forms.Keys.F11 Then .Fields.MainCancelButton.Highlight()
                If e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With

        Catch sdx As Common.Structures.ScreenDataException
            ' A screen data exception carries its own parameter text and user message, which are
            ' passed to the abort. Any other exception is passed with no message details.
            _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeStockLocation_StockLocationComplete\StocktakeStockLocation_StockLocationComplete.Editor\BusinessLogic.vb", "KeyDown")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeStockLocation_StockLocationComplete\StocktakeStockLocation_StockLocationComplete.Editor\BusinessLogic.vb", "KeyDown")
        Finally
            ' The flag is checked whether or not this method threw, so an abort flagged earlier
            ' also reaches the critical-error handling here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Neither argument is read. Both flags start True and nothing here changes them, so the save
    ''' button gets FullAccess, the cancel caption becomes "&amp;Cancel", and cancel always gets
    ''' FullAccess.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields

            Dim isOKToEdit As Boolean = True
            Dim isOKToSave As Boolean = True
            ' Static, so it keeps its value between calls on the same instance; it only records
            ' the last edit flag.
            Static lastIsOKToEdit As Boolean

            If lastIsOKToEdit = isOKToEdit Then
            Else
                lastIsOKToEdit = isOKToEdit
            End If

            If isOKToEdit AndAlso isOKToSave Then .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Else .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            If isOKToEdit Then .MainCancelButton.Caption = "&Cancel" Else .MainCancelButton.ResetCaption()
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

        End With
    End Sub

#End Region


#Region "Private Routines"


    ''' <summary>
    ''' The first argument is True when no StocktakeStockLocationID is loaded and the second is True
    ''' when one is, so exactly one of them is True.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .StocktakeStockLocationID.HasValue, .StocktakeStockLocationID.HasValue)
        End With
    End Function

    ''' <summary>
    ''' Stores the state first, then resets and reapplies the save button's permissions, so the
    ''' button reflects the permission types set most recently, such as those from
    ''' Main_RefreshControlPermissions.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch sdx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeStockLocation_StockLocationComplete\StocktakeStockLocation_StockLocationComplete.Editor\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeStockLocation_StockLocationComplete\StocktakeStockLocation_StockLocationComplete.Editor\BusinessLogic.vb", "RefreshState")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region


#Region "Control Events"


    ''' <summary>
    ''' Saves only when the button has FullAccess and the data binder's pre-save check passes. A
    ''' failed Main_Save skips every post-save step.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim success As Boolean = True

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then

                If _cfg.DataBinder.Main_PreSave Then

                    ' custom method pre save 
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                        ' Any result without Success ends the save before data is written; a
                        ' message is shown only if the result carries one.
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                            Exit Sub
                        End If
                    Catch exCustomMethod As Exception
                        ' An exception from the custom hook is logged and the save abandoned,
                        ' instead of going through the abort-and-close path.
                        MainForm.LogCustomMethodException(exCustomMethod, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeStockLocation_StockLocationComplete\StocktakeStockLocation_StockLocationComplete.Editor\BusinessLogic.vb", "MainSaveButton_Click")
                        Exit Sub
                    End Try

                    'save changes
                    Dim saved As Boolean = _cfg.DataBinder.Main_Save

                    'perform any on-save actions
                    If saved And success Then
                        ' With IsCloseOnSave True, setting DialogResult to OK ends a dialog shown
                        ' with ShowDialog. With both flags False, the saved record is reloaded
                        ' below.
                        If _cfg.IsCloseOnSave Then
                            ' close the window
                            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            'load the current record
                            _cfg.IsInitialised = False

                            ' Copying the current ID into the spawn parameters before Refresh
                            ' makes the reinitialised screen load the record just saved.
                            _cfg.SpawnParameters.StocktakeStockLocationID = .StocktakeStockLocationID

                            _cfg.Refresh()
                        End If
                    End If

                    'reset the screen
                    If saved And success AndAlso _cfg.IsResetOnSave Then
                        ' Unlike the reload branch, no ID is copied, so the refresh starts from
                        ' the existing spawn parameters. If IsCloseOnSave and IsResetOnSave are
                        ' both True, DialogResult is set to OK and this reset still runs.
                        _cfg.IsInitialised = False

                        _cfg.Refresh()
                    End If

                End If
            End If
        End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' DialogResult is set before Close so the code that showed the dialog reads Cancel.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub


#End Region


End Class

End Namespace
