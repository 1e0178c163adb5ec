' Business logic for the repat asset action details screen. It reacts to button clicks, tab
' selections, grid events and key presses, and works out which controls are editable, read-only or
' hidden. Permissions come from two layers. Main_RefreshControlPermissions sets modal permissions
' from unsaved changes. RefreshState sets state permissions from a GetState snapshot kept in
' _currentState. The navigation buttons first run a pre-navigation custom method, and a failed
' result or an exception stops the navigation. Saving runs Main_Save, then the file grid save,
' then SaveFile, and afterwards reloads either the whole screen or only the grid. Every method
' reaches the screen's fields, data binder and custom methods through the shared _cfg
' configuration.
#Region " Imports "

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Services.Excel.Data.AddedCount
Imports GALROREN.Common.Structures.TestResultSet
Imports System.IO
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

#End Region

Namespace RepatAssetAction.Details

    ''' <summary>Provides the BusinessLogic for the RepatAssetAction screen.</summary>
    Public Class BusinessLogic

#Region " Fields "

        ''' <summary>Links to the screen Configuration.</summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>The current state.</summary>
        Private _currentState As State

#End Region

#Region " Constructor "

        ''' <summary>The constructor.</summary>
        ''' <param name="config">The configuration.</param>
        Public Sub New(config As Configuration)
            ' Every handler in this class reads fields, the data binder and custom methods through
            ' _cfg, so a configuration must be supplied here before any event is wired to these
            ' methods.
            _cfg = config
        End Sub

#End Region

#Region " Properties "

        ''' <summary>The current state.</summary>
        Friend ReadOnly Property CurrentState As State
            Get
                ' Returns the snapshot stored by the most recent RefreshState call; until
                ' RefreshState has run at least once, this is the field's default value.
                Return Me._currentState
            End Get
        End Property

#End Region

#Region " Methods - Business Logic Event Handlers "

        ''' <summary>Business Logic actions to take when the tab is changed.</summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            ' Changing tab has no logic of its own and defers entirely to the configuration's
            ' Refresh.
            _cfg.Refresh()
        End Sub

        ''' <summary>Business Logic to execute when Button CancelImport is clicked.</summary>
        Public Sub CANCELIMPORTBUTTON_Click(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields
            Try
                ' The pre-navigation custom method can veto leaving the screen: its result is kept
                ' on _cfg.CustomMethodResult, and an unsuccessful result stops here, showing its
                ' user message only when it has one.
                _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    Exit Sub
                End If
            Catch ex As Exception
                ' An exception from the custom method is logged and also cancels the navigation,
                ' so a failing hook never lets the user leave for the summary list.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try
            ' Reached only after the hook succeeded; the summary list opens with default spawn
            ' parameters.
            App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatSummary.List.Configuration), New SalesOrderLine_RepatSummary.List.SpawnParameters)

        End Sub

        ''' <summary>Business Logic to execute when Button REPATASSETACTION_VALIDIMPORT_CommitImport is clicked.</summary>
        Public Sub REPATASSETACTION_VALIDIMPORT_COMMITIMPORTBUTTON_Click(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields
            Try
                ' Same veto pattern as the cancel-import button: the commit hook must succeed
                ' before any screen is opened.
                _cfg.CustomMethodResult = _cfg.CustomMethods.REPATASSETACTION_VALIDIMPORT_COMMITIMPORTBUTTON_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    Exit Sub
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try
            ' Where the user goes next depends on the claim-ownership answer. Yes opens the
            ' decision-in-progress details screen for the owner client, and No returns to the
            ' summary list. If neither flag compares equal to True, the commit hook has run but no
            ' screen opens.
            If screenFields.ClaimOwnershipYNAnswer_IsYes = True Then
                ' The owner client's ID is handed to the next screen through its spawn parameters,
                ' which ties that screen to the same client as this record.
                App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatAssetDecisionInProgress.Details.Configuration), New SalesOrderLine_RepatAssetDecisionInProgress.Details.SpawnParameters() With {.ClientID = _cfg.Fields.OwnerClientID})
            ElseIf screenFields.ClaimOwnershipYNAnswer_IsNo = True Then
                App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatSummary.List.Configuration), New SalesOrderLine_RepatSummary.List.SpawnParameters)
            End If
        End Sub

        ''' <summary>Business Logic to execute when Button RepatAssetAction_InvalidImport_ExportRepatAssetActionImport is clicked.</summary>
        Public Sub RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton_Click(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields
            Try
                ' The invalid-import Excel report is built for this screen's RepatAssetActionID,
                ' so it lists only the invalid rows of the current action.
                Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.RepatAssetAction_InvalidImport.Excel.Report(screenFields.RepatAssetActionID))

                ' OpenAsExcel signals failure through its return value rather than by throwing, so
                ' the helper's ErrorMessage is shown in that case.
                If Not reportHelper.OpenAsExcel Then
                    MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                End If
            Catch ex As CacheItemException
                ' A CacheItemException has a message meant for the user, so it is both logged and
                ' shown. Other exceptions are logged and their message shown.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Exit Sub
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                ' For any other exception, the raw exception message is what the user sees.
                MessageBoxHelper.ShowOK(ex.Message)
                Exit Sub
            End Try
        End Sub

        ''' <summary>Business Logic to execute when Button RepatAssetAction_InvalidImport_DiscardInvalidRows is clicked (discard invalid imports).</summary>
        Public Sub RepatAssetAction_InvalidImport_DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields
            ' Delegates through _cfg.BusinessLogic to RepatAssetActionImport_DeleteInvalid, which
            ' handles its own confirmation, errors and refresh. Its Boolean result is not used
            ' here.
            _cfg.BusinessLogic.RepatAssetActionImport_DeleteInvalid()
        End Sub

#End Region

#Region " Methods - Business Logic Procedures "

        ''' <summary>Handles key down events</summary>
        ''' <param name="e"></param>
        Public Sub KeyDown(e As KeyEventArgs)
            ' Keyboard shortcuts: F7 and F8 move focus backward and forward through the controls.
            ' F12 and F11 only move focus to Save or Cancel, and only on the Main tab. Alt+S and
            ' Alt+C also invoke the click, but only when that button is currently Editable.
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        ' The second argument of SelectNextControl is the direction: False here
                        ' for F7 moves backward, True for F8 moves forward.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainSaveButton.Select()
                        End If
                    ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                        ' Alt+S uses the same Editable gate that MainSaveButton_Click checks
                        ' itself. Selecting the button first moves focus off the field being
                        ' edited before the save runs.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            ' Passing Nothing for sender and e is harmless because neither
                            ' MainSaveButton_Click nor CancelButton_Click reads its arguments.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainCancelButton.Select()
                        End If
                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries extra parameter and user text, which are handed to
                ' SetAbortAndClose. Any other exception goes through the plain overload below.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs after either catch, so the critical-error path is taken whenever
                ' the abort flag ends up set, whether by these catches or by earlier code.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>Business Logic to execute when Tab MainTab is selected.</summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            ' Initialise grid if not already.
            If Not _cfg.Fields.RepatAssetActionFileGrid.IsInitialised Then _cfg.Fields.RepatAssetActionFileGrid.Initialise()
            ' Refresh grid data if changed.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.RepatAssetActionFileGrid.IsDirty OrElse Not RepatAssetActionFileGrid_DATA.IsValid Then
                ' Grid data is reloaded only when the screen is not yet initialised, the grid has
                ' unsaved edits, or its cached data is no longer valid. Otherwise the rows already
                ' loaded are kept. After a reload, the grid's dependency permission is reset to
                ' Editable.
                _cfg.DataBinder.Refresh_RepatAssetActionFileGrid()
                _cfg.Fields.RepatAssetActionFileGrid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If
        End Sub

        ''' <summary>Business Logic to execute when Tab SalesOrderLineTab is selected.</summary>
        Public Sub RefreshGrids_SalesOrderLineTab(sender As Object, e As EventArgs)
            ' Initialise grid if not already.
            If Not _cfg.Fields.SalesOrderLineGrid.IsInitialised Then _cfg.Fields.SalesOrderLineGrid.Initialise()
            ' Refresh grid data if changed.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderLineGrid.IsDirty OrElse Not SalesOrderLineGrid_DATA.IsValid Then
                ' Same reload rule as the file grid: first load, dirty grid, or an invalidated
                ' cache triggers a fresh read of the sales order line data.
                _cfg.DataBinder.Refresh_SalesOrderLineGrid()
                _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If
        End Sub

        ''' <summary>Business Logic to execute when Tab RepatAssetAction_ValidImportTab is selected.</summary>
        Public Sub RefreshGrids_RepatAssetAction_ValidImportTab(sender As Object, e As EventArgs)
            ' Initialise grid if not already.
            If Not _cfg.Fields.RepatAssetAction_ValidImportGrid.IsInitialised Then _cfg.Fields.RepatAssetAction_ValidImportGrid.Initialise()
            ' Refresh grid data if changed.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.RepatAssetAction_ValidImportGrid.IsDirty OrElse Not RepatAssetAction_ValidImportGrid_DATA.IsValid Then
                ' Same reload rule, applied to the valid-import rows shown on the ValidImport tab.
                _cfg.DataBinder.Refresh_RepatAssetAction_ValidImportGrid()
                _cfg.Fields.RepatAssetAction_ValidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If
        End Sub

        ''' <summary>Business Logic to execute when Tab RepatAssetAction_InvalidImportTab is selected.</summary>
        Public Sub RefreshGrids_RepatAssetAction_InvalidImportTab(sender As Object, e As EventArgs)
            ' Initialise grid if not already.
            If Not _cfg.Fields.RepatAssetAction_InvalidImportGrid.IsInitialised Then _cfg.Fields.RepatAssetAction_InvalidImportGrid.Initialise()
            ' Refresh grid data if changed.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.RepatAssetAction_InvalidImportGrid.IsDirty OrElse Not RepatAssetAction_InvalidImportGrid_DATA.IsValid Then
                ' Same reload rule, applied to the invalid-import rows shown on the InvalidImport
                ' tab.
                _cfg.DataBinder.Refresh_RepatAssetAction_InvalidImportGrid()
                _cfg.Fields.RepatAssetAction_InvalidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If
        End Sub

        ''' <summary>Business Logic to execute when Grid RepatAssetActionFileGrid has its data changed.</summary>
        Public Sub RepatAssetActionFileGrid_GridChanged(sender As Object, row As GridRow)
            ' Stores the row's freshly computed validity in COLUMN_ISVALID, which
            ' RepatAssetActionFileGrid_IsValid later scans across all rows. It then re-evaluates
            ' permissions as a grid interaction, so the Save button follows the change. A Nothing
            ' row skips only the flag update.
            If row IsNot Nothing Then row.Value(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISVALID) = RepatAssetActionFileGrid_RowIsValid(row)
            Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.RepatAssetActionFileGrid.Name)
        End Sub

        ''' <summary>Business Logic to execute when Grid RepatAssetActionFileGrid has a button clicked.</summary>
        Public Sub RepatAssetActionFileGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Dim screenFields As Fields = _cfg.Fields
            Select Case buttonName
                Case "REPATASSETACTIONFILEGRID_DOWNLOADFILEBUTTON" ' DownloadFile
                    Try
                        ' The download logic returns its outcome as a result object instead of
                        ' throwing. Any message it carries, whether a validation note or an error,
                        ' is shown. Exceptions are only logged, with no message to the user.
                        Dim jobHelperResult As ICustomMethodResult = _cfg.BusinessLogic.RepatAssetActionFileGrid_DownloadFileButton_Action(row)
                        If jobHelperResult.HasMessage Then MessageBoxHelper.ShowOK(jobHelperResult.UserMessage)
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try
                Case "REPATASSETACTIONFILEGRID_VIEWFILEBUTTON" ' ViewFile
                    ' Viewing hands the row's FileRefID to MainFormHelpers.ViewItem and does not
                    ' touch the grid's data.
                    MainFormHelpers.ViewItem(row.Value(Fields.RepatAssetActionFileGrid_Columns.FileRefID))
                Case "REPATASSETACTIONFILEGRID_DELETEBUTTON" ' Delete
                    ' Cannot delete records/ this row if not saved
                    If Not screenFields.RepatAssetActionFileGrid.CurrentRow.IsAdded AndAlso screenFields.RepatAssetActionFileGrid.CurrentRow.Value(Fields.RepatAssetActionFileGrid_Columns.RepatAssetActionFileID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If
                    ' Delete new records
                    If screenFields.RepatAssetActionFileGrid.CurrentRow.Value(Fields.RepatAssetActionFileGrid_Columns.RepatAssetActionFileID) Is Nothing OrElse
                     screenFields.RepatAssetActionFileGrid.CurrentRow.Value(Fields.RepatAssetActionFileGrid_Columns.RepatAssetActionFileID) Is DBNull.Value Then
                        screenFields.RepatAssetActionFileGrid.DeleteCurrentRow()
                    Else
                        ' Mark any existing record for a db delete.
                        screenFields.RepatAssetActionFileGrid.CurrentRow.Value(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISDELETED) = Not screenFields.RepatAssetActionFileGrid.CurrentRow.Value(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISDELETED)
                    End If
                    ' After either branch, the row is repainted so the delete mark shows, and the
                    ' grid is flagged dirty so the pending change counts as unsaved.
                    screenFields.RepatAssetActionFileGrid.RepaintCurrentRow()
                    ' A dirty file grid makes Main_RefreshControlPermissions treat the screen as
                    ' modal, which is what makes Save available for the delete.
                    screenFields.RepatAssetActionFileGrid.IsDirty = True
                    ' Re-running GridChanged recomputes the validity flag and permissions. It
                    ' tolerates a Nothing row, so it can be called whatever CurrentRow is after
                    ' the delete.
                    Me.RepatAssetActionFileGrid_GridChanged(screenFields.RepatAssetActionFileGrid, screenFields.RepatAssetActionFileGrid.CurrentRow)
            End Select
        End Sub

        ''' <summary>Business Logic to execute when Grid RepatAssetAction_InvalidImportGrid has a button clicked.</summary>
        Public Sub RepatAssetAction_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Dim screenFields As Fields = _cfg.Fields
            Select Case buttonName
                Case "REPATASSETACTION_INVALIDIMPORTGRID_EDITREPATASSETBUTTON" ' EditRepatAsset
                    Try
                        ' The edit button has no built-in action: the custom method does all the
                        ' work. Its message is shown whether or not it succeeded, and an exception
                        ' is only logged.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.RepatAssetAction_InvalidImportGrid_EditRepatAssetButton_Click(sender, row)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try
            End Select
        End Sub

        ''' <summary>Business Logic to execute when RepatAssetActionFileGrid_COLUMN_ERRORBUTTON is clicked.</summary>
        Friend Sub RepatAssetActionFileGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            Dim screenFields As Fields = _cfg.Fields
            ' The error popup appears only when the clicked column is the error button and the
            ' row's error flag converts to True. Clicks on other columns, or on rows without an
            ' error, do nothing.
            If column.Equals(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORBUTTON) AndAlso (CType(row.Value(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORFLAG), Boolean)) Then
                If row.Value(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CType(row.Value(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORTEXT), String))
                Else
                    ' Used when the row is flagged as an error but its error text is empty, so the
                    ' user still gets a response to the click.
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If
        End Sub

        ''' <summary>Business Logic to execute upon double-clicking a grid row.</summary>
        Friend Sub RepatAssetActionFileGrid_RowDoubleClick(sender As Object, row As GridRow)
            Dim screenFields As Fields = _cfg.Fields
            'when the cell is double clicked, fire the click of the ViewFile button
            If (Fields.RepatAssetActionFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) OrElse
                    (Fields.RepatAssetActionFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                     Not (Fields.RepatAssetActionFileGrid_Columns.ViewFileButton.IsDataAction OrElse Fields.RepatAssetActionFileGrid_Columns.ViewFileButton.ControlPermissions.IsModal)) Then
                RepatAssetActionFileGrid_ButtonClick(sender, "REPATASSETACTIONFILEGRID_VIEWFILEBUTTON", row)
            End If
        End Sub

        ''' <summary>Business Logic to execute upon double-clicking a grid row.</summary>
        Friend Sub RepatAssetAction_InvalidImportGrid_RowDoubleClick(sender As Object, row As GridRow)
            Dim screenFields As Fields = _cfg.Fields
            'when the cell is double clicked, fire the click of the EditButton
            If (Fields.RepatAssetAction_InvalidImportGrid_Columns.EditRepatAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) OrElse
                    (Fields.RepatAssetAction_InvalidImportGrid_Columns.EditRepatAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                     Not (Fields.RepatAssetAction_InvalidImportGrid_Columns.EditRepatAssetButton.IsDataAction OrElse Fields.RepatAssetAction_InvalidImportGrid_Columns.EditRepatAssetButton.ControlPermissions.IsModal)) Then
                RepatAssetAction_InvalidImportGrid_ButtonClick(sender, "REPATASSETACTION_INVALIDIMPORTGRID_EDITREPATASSETBUTTON", row)
            End If
        End Sub

        ''' <summary>Business Logic to execute when TextChanged is triggered.</summary>
        Public Sub ClaimOwnershipYNAnswer_IsYes_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The asterisk marks Action Text as required when ownership is claimed, which
                    ' matches Main_IsValid refusing a Yes answer with no Action Text.
                    If .ClaimOwnershipYNAnswer_IsYes = True Then
                        .ActionTextTextBox_Label.Caption = "Action Text: *"
                    Else
                        .ActionTextTextBox_Label.Caption = "Action Text: "
                    End If
                    If .ClaimOwnershipYNAnswer_IsYes <> True Then
                        ' Any Action Text entered is discarded once the answer is no longer Yes,
                        ' so no text is kept for an unclaimed asset.
                        .ActionTextTextBox.Value = Nothing
                    End If
                    ' RefreshState recomputes the state snapshot, and its
                    ' NotClaimOwnershipYNAnswer_IsYes rule makes Action Text read-only when the
                    ' answer is No.
                    Me.RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Editing Action Text marks the binder dirty, which puts the screen into modal mode.
        ''' Refreshing as a Control interaction then locks the file grid while the edit is unsaved.
        ''' </summary>
        Public Sub ActionTextTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Control)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Dropping files onto the list counts as an unsaved change in the same way as editing
        ''' Action Text, so it also puts the screen into modal mode.
        ''' </summary>
        Public Sub FileListBox_DragDrop(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Control)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " Methods - Business Logic Functions "

        ''' <summary>Determine whether the modal state has changed, and set control permission accordingly.</summary>
        ''' <param name="userInteractionType">Specify a particular UserInteractionType to refresh control permissions.</param>
        ''' <param name="gridName">Optional. Excludes a grid from the preset control states.</param>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            ' A Static local keeps its value between calls on this instance. It starts False, so a
            ' first call with clean data skips the locking block. The block runs only when
            ' modality actually changes. Example: first edit, True versus False, locks the screen;
            ' a clean save later, False versus True, unlocks it.
            Static modalDetected As Boolean
            Dim screenFields As Fields = _cfg.Fields
            ' The screen counts as modal when either the bound fields or the file grid hold
            ' unsaved changes.
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty
            Dim isValidMain As Boolean = True

            If _cfg.Fields.RepatAssetActionFileGrid.IsDirty Then isModal = True


            ' Validity only decides whether Save is offered. It combines the Action Text rule with
            ' the file grid's row checks.
            If Not Main_IsValid() Then
                isValidMain = False
            End If

            If RepatAssetActionFileGrid_IsValid() = False Then
                isValidMain = False
            End If


            ' Because this block runs only on a transition, the interaction type of the first
            ' change decides what gets locked. A grid edit locks the main text controls and file
            ' list. A control edit locks the file grid. Initialise sets both. Later calls while
            ' still modal do not change these.
            If isModal <> modalDetected Then
                modalDetected = isModal

                ' Set modality of the screen.
                App.MainForm.IsModal = isModal

                ' While modal, other windows, menus and tabs become ReadOnly, but
                ' CancelImportButton becomes Hidden. When not modal, both become Editable.
                Dim modalPermissionType As PermissionType = If(isModal, PermissionType.ReadOnly, PermissionType.Editable)
                Dim nonModalPermissionType As PermissionType = If(isModal, PermissionType.Hidden, PermissionType.Editable)

                ' Set modality of the screen.
                App.MainForm.SetNonActiveWindows(modalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                ' Set control permissions. 
                Me.SetScreenTabModalPermissionType("Main", modalPermissionType)
                screenFields.CancelImportButton.ControlPermissions.ModalPermissionType = nonModalPermissionType

                If userInteractionType = UserInteractionType.Grid Then
                    screenFields.ActionTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.ClaimOwnershipYNAnswerNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.CommitedTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.OwnerClientNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.FileListBox.ControlPermissions.ModalPermissionType = modalPermissionType
                ElseIf userInteractionType = UserInteractionType.Control Then
                    screenFields.RepatAssetActionFileGrid.ControlPermissions.ModalPermissionType = modalPermissionType
                ElseIf userInteractionType = UserInteractionType.Initialise Then
                    screenFields.RepatAssetActionFileGrid.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.ActionTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.ClaimOwnershipYNAnswerNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.CommitedTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.OwnerClientNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    screenFields.FileListBox.ControlPermissions.ModalPermissionType = modalPermissionType
                End If

                ' Set grid column permission types.
                Fields.RepatAssetActionFileGrid_Columns.DownloadFileButton.ControlPermissions.ModalPermissionType = modalPermissionType
                Fields.RepatAssetActionFileGrid_Columns.ViewFileButton.ControlPermissions.ModalPermissionType = modalPermissionType


            End If

            ' Save is shown only when there are pending changes and everything is valid. Example:
            ' Yes with empty Action Text keeps Save hidden even though the screen is dirty.
            If isModal AndAlso isValidMain <> False Then
                screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            ' Cancel stays visible while there are changes, and also for a new unsaved record (no
            ' ID) so the user can back out of creating it.
            If isModal OrElse Not screenFields.RepatAssetActionID.HasValue Then
                screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If


            ' Unlike the block above, this applies the grid's permissions on every call, so Save
            ' and Cancel changes and grid updates are pushed each time.
            screenFields.RepatAssetActionFileGrid.ApplyPermissionType()

        End Sub

        ''' <summary>Set tab modal permissions - excludeScreenTab is excluded so can be gridenabled.</summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            With _cfg.Fields
                ' Tabs are matched by fixed names. A name that matches none of the four sets the
                ' permission on all of them.
                If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "SalesOrderLine" Then .SalesOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "RepatAssetAction_ValidImport" Then .RepatAssetAction_ValidImportTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "RepatAssetAction_InvalidImport" Then .RepatAssetAction_InvalidImportTab.ControlPermissions.ModalPermissionType = permissionType
            End With
        End Sub

        ''' <summary>Checks whether the SaveCancel buttons can be be displayed.</summary>
        Public Function Main_IsValid() As Boolean
            ' The only rule: a Yes answer requires Action Text to be present. Example: Yes with
            ' Value Nothing returns False, while No with Value Nothing returns True.
            With _cfg.Fields
                If ((.ClaimOwnershipYNAnswer_IsYes = True)) AndAlso (.ActionTextTextBox.Value Is Nothing) Then
                    Return False
                End If

                Return True
            End With
        End Function

        ''' <summary>Indicates whether the grid gridRepatAssetActionFileGrid is valid.</summary>
        Public Function RepatAssetActionFileGrid_IsValid() As Boolean
            With _cfg.Fields
                ' A hidden grid, or one with no data, never blocks saving.
                If .RepatAssetActionFileGrid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse .RepatAssetActionFileGrid.Data Is Nothing Then Return True
                'Check if we have any invalid rows, if so then we have an invalid screen.
                Dim hasInvalidRows As Boolean = .RepatAssetActionFileGrid.Data.AsEnumerable().Any(Function(row) (Not row.Field(Of Nullable(Of Boolean))(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISVALID.ColumnName)))
                ' When no row carries a False validity flag but the grid is dirty, the current row
                ' is checked live, because its stored flag may lag behind the latest edit. A
                ' Nothing current row then makes the grid invalid.
                If Not hasInvalidRows AndAlso .RepatAssetActionFileGrid.IsDirty Then
                    Return RepatAssetActionFileGrid_RowIsValid(.RepatAssetActionFileGrid.CurrentRow)
                End If
                Return Not hasInvalidRows
            End With
        End Function

        ''' <summary>Indicates whether the grid gridRepatAssetActionFileGrid's selected row is valid.</summary>
        Public Function RepatAssetActionFileGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                ' A missing row is treated as invalid, which is what makes
                ' RepatAssetActionFileGrid_IsValid fail when the grid has no current row.
                If row Is Nothing Then Return False
                ' A row marked for deletion is valid, so its delete can be saved
                Dim isValidCheck As Boolean = CType(row.ValidationValue(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISDELETED), Boolean)
                If isValidCheck Then
                    Return True
                Else
                    ' Add any other custom row conditions that need to be checked here
                    Return True
                End If
            End With
        End Function

        ''' <summary>Returns the current state of the screen.</summary>
        Protected Function GetState() As State
            ' Add and Edit are opposites, based on whether RepatAssetActionID has a value.
            ' HasImport needs either import flag to match True. HasNoPendingImport needs both
            ' flags to match False. The two grid-data flags are True when the cache item is
            ' missing or its data is empty.
            With _cfg.Fields
                Return New State(
                    Add:=Not .RepatAssetActionID.HasValue,
                    Edit:=.RepatAssetActionID.HasValue,
                    HasImport:=(ExactMatch(.HasRepatAssetActionImport_InvalidImport, True) OrElse ExactMatch(.HasRepatAssetActionImport_ValidImport, True)),
                    hasNoPendingImport:=(ExactMatch(.HasRepatAssetActionImport_InvalidImport, False) AndAlso ExactMatch(.HasRepatAssetActionImport_ValidImport, False)),
                    hasNoRepatAssetAction_InvalidImportGridData:=(RepatAssetAction_InvalidImportGrid_DATA.CacheItem Is Nothing OrElse RepatAssetAction_InvalidImportGrid_DATA.CacheItem.Data.IsEmpty),
                    hasNoRepatAssetAction_ValidImportGridData:=(RepatAssetAction_ValidImportGrid_DATA.CacheItem Is Nothing OrElse RepatAssetAction_ValidImportGrid_DATA.CacheItem.Data.IsEmpty),
                    hasNoRepatAssetActionImport_InvalidImport:=(ExactMatch(.HasRepatAssetActionImport_InvalidImport, False)),
                    hasNoRepatAssetActionImport_ValidImport:=(ExactMatch(.HasRepatAssetActionImport_ValidImport, False)),
                    notClaimOwnershipYNAnswer_IsYes:=(ExactMatch(.ClaimOwnershipYNAnswer_IsYes, False)))
            End With
        End Function

        ''' <summary>Refresh the current state of the screen which sets the screen permissions accordingly.</summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' The state is captured once, up front, so every rule below reads the same
                    ' snapshot.
                    _currentState = GetState()
                    ' Reset field states back to initial values.
                    .MainTab.ControlPermissions.ResetState()
                    .SalesOrderLineTab.ControlPermissions.ResetState()
                    .RepatAssetAction_ValidImportTab.ControlPermissions.ResetState()
                    .RepatAssetAction_InvalidImportTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .RepatAssetAction_ValidImportTab.Name Then .RepatAssetAction_ValidImportTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .RepatAssetAction_InvalidImportTab.Name Then .RepatAssetAction_InvalidImportTab.ControlPermissions.ResetState()
                    .ActionTextTextBox.ControlPermissions.ResetState()
                    .CancelImportButton.ControlPermissions.ResetState()
                    .RepatAssetAction_ValidImport_CommitImportButton.ControlPermissions.ResetState()
                    .RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton.ControlPermissions.ResetState()
                    .RepatAssetAction_InvalidImport_DiscardInvalidRowsButton.ControlPermissions.ResetState()

                    ' Set field state permissions.
                    If _currentState.HasNoPendingImport Then .ActionTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.NotClaimOwnershipYNAnswer_IsYes Then .ActionTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' A new record shows only the Main tab: the Assets, Valid and Invalid tabs are
                    ' all hidden below. Each hide also moves the selection to the default tab if
                    ' the hidden tab was selected, so the user is never left on an invisible tab.
                    If _currentState.Add Then
                        .SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                        If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If
                    ' Hide 'ValidImport' tab.
                    If _currentState.Add Then
                        .RepatAssetAction_ValidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                        If .Tabs.SelectedTab = .RepatAssetAction_ValidImportTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If
                    ' Hide 'InvalidImport' tab.
                    If _currentState.Add Then
                        .RepatAssetAction_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                        If .Tabs.SelectedTab = .RepatAssetAction_InvalidImportTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If
                    ' Hide Assets tab.
                    If _currentState.HasImport Then
                        ' While an import is pending, the Assets tab is hidden as well. Example: a
                        ' saved record with only a valid import shows Main and Valid Rows, and
                        ' hides Assets and Invalid Rows.
                        .SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                        If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If
                    ' Hide 'InvalidImport' tab.
                    If _currentState.HasNoRepatAssetActionImport_InvalidImport Then
                        ' The Invalid Rows tab appears only when the invalid-import flag is set.
                        .RepatAssetAction_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                        If .Tabs.SelectedTab = .RepatAssetAction_InvalidImportTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If
                    ' Hide 'ValidImport' tab.
                    If _currentState.HasNoRepatAssetActionImport_ValidImport Then
                        ' The Valid Rows tab appears only when the valid-import flag is set.
                        .RepatAssetAction_ValidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                        If .Tabs.SelectedTab = .RepatAssetAction_ValidImportTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If
                    ' Hide 'CancelImportButton' button.
                    If _currentState.Add Then .CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    ' Hide 'CancelImportButton' button.
                    If _currentState.HasNoPendingImport Then .CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    ' Hide 'RepatAssetAction_ValidImport_CommitImportButton' button.
                    If _currentState.HasNoRepatAssetAction_ValidImportGridData Then .RepatAssetAction_ValidImport_CommitImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    ' Hide 'RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton' button.
                    If _currentState.HasNoRepatAssetAction_InvalidImportGridData Then .RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    ' Hide 'RepatAssetAction_InvalidImport_DiscardInvalidRowsButton' button.
                    If _currentState.HasNoRepatAssetAction_InvalidImportGridData Then .RepatAssetAction_InvalidImport_DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hidden


                    ' Apply permissions to the screen's fields.
                    .ActionTextTextBox.ControlPermissions.ApplyPermissionType()
                    ' Permissions are applied only after every rule has run, so the combined
                    ' result reaches each control in a single pass.
                    .CancelImportButton.ControlPermissions.ApplyPermissionType()
                    .RepatAssetAction_ValidImport_CommitImportButton.ControlPermissions.ApplyPermissionType()
                    .RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton.ControlPermissions.ApplyPermissionType()
                    .RepatAssetAction_InvalidImport_DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()

                    'Apply permissions to the tabs
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    ' Tabs are applied last, after the selection may have moved to the default tab
                    ' in the rules above.
                    .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
                    .RepatAssetAction_ValidImportTab.ControlPermissions.ApplyPermissionType()
                    .RepatAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .RepatAssetAction_ValidImportTab.Name Then .RepatAssetAction_ValidImportTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .RepatAssetAction_InvalidImportTab.Name Then .RepatAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>Run the save data process, then refresh or critical error as appropriate.</summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim processOK As Boolean = True
            Dim gridsOK As Boolean = True
            With _cfg.Fields
                ' Nothing is saved unless Save is currently Editable and the binder's pre-save
                ' check passes. This gate also covers the Alt+S path.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Editable OrElse Not _cfg.DataBinder.Main_PreSave Then Exit Sub
                ' Errors from a previous attempt are cleared so only this save's errors are
                ' reported.
                .UpdateErrorList.Clear()
                ' The file grid is saved only after the main record saved successfully.
                processOK = _cfg.DataBinder.Main_Save()
                If processOK Then
                    If gridsOK Then gridsOK = _cfg.DataBinder.RepatAssetActionFileGrid_Save
                    If .RepatAssetActionFileGrid.HasError Then
                        ' The count is put into the message; for example, an ErrorCount of 3 gives
                        ' "3 record(s) could not be saved…".
                        .RepatAssetActionFileGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .RepatAssetActionFileGrid.ErrorCount)
                    Else
                        .RepatAssetActionFileGrid.SaveErrorMessage = Nothing
                    End If
                End If
                ' SaveFile receives True only when both the main record and the grid saved, and
                ' False as soon as the main save failed.
                _cfg.DataBinder.SaveFile(If(Not processOK, False, gridsOK))
                ' Full success reloads the whole screen. If the main save succeeded but the grid
                ' failed, only the grid is reloaded and its error message shown, leaving the
                ' failed rows for correction. A failed main save reloads nothing.
                If processOK And gridsOK Then
                    'POST SAVE TO REFRESH DATA AND PERMISSIONS
                    _cfg.Refresh()
                    'POST SAVE END
                ElseIf processOK Then
                    _cfg.DataBinder.Refresh_RepatAssetActionFileGrid()

                    If .RepatAssetActionFileGrid.HasError Then
                        MessageBoxHelper.ShowOK(.RepatAssetActionFileGrid.SaveErrorMessage)
                    End If

                End If
                ' Files dropped into the list are cleared after every save attempt that got past
                ' the guard, whatever its outcome.
                ClearUnboundList()
            End With
        End Sub

        ''' <summary>Handles the cancel button click event.</summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' A record that was never saved has nothing to reload. It is marked clean, and the
                ' Initialise refresh lifts the modal lock unless the file grid is still dirty,
                ' before the screen closes.
                If Not .RepatAssetActionID.HasValue Then
                    _cfg.DataBinder.IsDirty = False
                    Main_RefreshControlPermissions(UserInteractionType.Initialise)
                    RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
                Else
                    ' For a saved record, cancelling resets the grid's counts and reloads it
                    ' through Refresh, which drops the edits.
                    .RepatAssetActionFileGrid.ResetCounts()
                    _cfg.Refresh()
                End If
                ' Files dropped but not saved are discarded in both cases.
                ClearUnboundList()
            End With
        End Sub

        ''' <summary>Handles the Leave event of the RepatAssetActionFileGrid grid.</summary>
        Friend Sub RepatAssetActionFileGrid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Leaving the grid with an invalid new row discards that unfinished row rather than
                ' leaving it in the grid.
                If .RepatAssetActionFileGrid.CurrentRow IsNot Nothing AndAlso .RepatAssetActionFileGrid.CurrentRow.IsNewRow AndAlso Not RepatAssetActionFileGrid_RowIsValid(.RepatAssetActionFileGrid.CurrentRow) Then
                    .RepatAssetActionFileGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

        ''' <summary>Update tab captions with counts.</summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                ' A saved record shows counts from the screen data cache, for example "Valid Rows
                ' (12)". A new record shows the captions without counts.
                If .RepatAssetActionID IsNot Nothing Then
                    .Tabs.SetCaption("SalesOrderLine", "Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.SALESORDERLINECHANGELOGCOUNT, True) & ")")
                    .Tabs.SetCaption("RepatAssetAction_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.REPATASSETACTIONIMPORT_VALIDCOUNT, True) & ")")
                    .Tabs.SetCaption("RepatAssetAction_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.REPATASSETACTIONIMPORT_INVALIDCOUNT, True) & ")")
                Else
                    .Tabs.SetCaption("SalesOrderLine", "Assets")
                    .Tabs.SetCaption("RepatAssetAction_ValidImport", "Valid Rows")
                    .Tabs.SetCaption("RepatAssetAction_InvalidImport", "Invalid Rows")
                End If
            End With
        End Sub

        ''' <summary>Clears the unbound list of any unsaved values.</summary>
        Private Sub ClearUnboundList()
            ' The suppress flag is raised only for the duration of the clear, so events triggered
            ' by emptying the list are suppressed.
            WFSV.IsSuppressEvents = True
            _cfg.Fields.FileListBox.ClearUnbound()
            WFSV.IsSuppressEvents = False
        End Sub

        ''' <summary>Enables drag and drop functionality for the screen.</summary>
        Public Sub InitialiseDragDrop()
            Dim screenFields As Fields = _cfg.Fields
            ' The old helper's handlers are removed before it is replaced, so repeated calls do
            ' not stack duplicate drag-and-drop handlers on the same list box.
            If screenFields.DragDropHelper IsNot Nothing Then
                screenFields.DragDropHelper.RemoveHandlers()
                screenFields.DragDropHelper = Nothing
            End If

            ' The new helper is attached to the file list. Drops are enabled, several files can be
            ' selected together, and any leftover unbound entries are cleared.
            screenFields.DragDropHelper = New ListBoxDragDropHelper(screenFields.FileListBox)
            screenFields.FileListBox.AllowDrop = True

            screenFields.FileListBox.SelectionMode = SelectionMode.MultiExtended
            screenFields.FileListBox.ClearUnbound()
        End Sub

#Region " Delete Invalid Action "

        ''' <summary>Handles the click event</summary>
        ''' <returns>Returns True if success, False otherwise.</returns>
        Friend Function RepatAssetActionImport_DeleteInvalid() As Boolean
            Dim screenFields As Fields = _cfg.Fields

            Dim confirmationMessage As String = $"Are you sure you want to discard all invalid row(s)?{vbNewLine}{vbNewLine}All discarded invalid rows will not be included in the final import. Alternatively you could cancel the import, correct the Excel file and try importing again."
            ' Answering No returns False before anything reaches the database.
            If String.IsNullOrEmpty(confirmationMessage) = False AndAlso MessageBoxHelper.ShowYesNo(confirmationMessage) = DialogResult.No Then
                Return False
            End If

            Dim procResult As ProcResult
            Dim success As Boolean = True
            ' The invalid import rows are deleted by a single data-layer call for this
            ' RepatAssetActionID.
            procResult = APSV.DataLayer.RepatAssetActionImport_DeleteInvalid.Execute(screenFields.RepatAssetActionID)
            If Not procResult.Success Then
                success = False
                ' Any failure shows its message to the user, but only failures that are not
                ' validation failures are logged.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
            End If
            ' The screen is refreshed after both success and failure so its grids, counts and
            ' state match what the database now holds.
            _cfg.Refresh()
            Return success
        End Function

#End Region

#End Region

#Region " Methods - Business Logic Custom Methods "

        ''' <summary>Business logic for the FileRefButton_ButtonClick event.</summary>
        ''' <param name="row">The selected row.</param>
        ''' <returns>Returns an instance of the JobHelperResult class.</returns>
        Public Function RepatAssetActionFileGrid_DownloadFileButton_Action(row As GridRow) As ICustomMethodResult
            Dim screenFields As Fields = _cfg.Fields
            ' This prefix starts each failure message, for example "An error occurred while
            ' downloading the file: … This file has no FileRefID".
            Dim status As String = "An error occurred while"
            ' Files are downloaded to the Downloads folder under the user's profile. The trailing
            ' backslash is kept as part of the folder path.
            Dim tempFolder As String = $"{Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)}\Downloads\"
            ' A row without a FileRefID gets a validation result, and nothing is fetched or
            ' downloaded.
            If Not (CType(row.Value(Fields.RepatAssetActionFileGrid_Columns.FileRefID), Integer?)).HasValue Then Return New CustomMethodValidation($"{status} downloading the file:{vbNewLine}{vbNewLine}* This file has no FileRefID")
            'Get the file records
            Dim cacheItem As CacheItem = APSV.DataLayer.FileRef.Get(row.Value(Fields.RepatAssetActionFileGrid_Columns.FileRefID))
            ' The file record must load successfully and contain exactly one row. Otherwise an
            ' error result describing the cache item is returned.
            If Not cacheItem.Success Then Return New CustomMethodError(cacheItem)
            If Not cacheItem.Data.IsSingleRow Then Return New CustomMethodSingleRowDataError(cacheItem)

            ' The stored file is located by storage name, file name and extension from that single
            ' row, and written into the download folder.
            Dim result As JobHelperResult = New BlobStorageHelper(5, Nothing).DownloadFile(
                               cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILESTORAGENAME),
                               cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILENAME),
                               cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILEEXTENSION),
                               tempFolder)
            ' Only a critical error from the download stops here. Any other result carries on to
            ' opening the folder.
            If result.IsCriticalError Then Return New CustomMethodError(result)

            ' The folder is opened rather than the file itself, leaving the user to choose which
            ' download to open.
            MainFormHelpers.ViewFolder(tempFolder)

            ' Success carries no message, so the calling button handler shows nothing.
            Return New CustomMethodSuccess
        End Function

#End Region

    End Class

End Namespace
