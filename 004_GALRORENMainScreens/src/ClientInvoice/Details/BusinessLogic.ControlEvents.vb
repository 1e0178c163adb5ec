' Handles user events on the client-invoice detail screen: grid button clicks, row clicks, row
' double-clicks and change events on the editable header controls. Each double-click handler
' checks the permission of one button and then calls the matching ButtonClick handler, so a
' double-click takes the same path as pressing that button. Delete buttons either toggle a
' soft-delete flag on rows that have a stored ID or remove unsaved rows outright, then mark the
' grid dirty and raise its GridChanged handler. Control-change handlers mark the shared data
' binder dirty and recompute permissions through Main_RefreshControlPermissions, which switches
' the main form in or out of modal mode only when the dirty state changes.
Imports GALROREN.Details.Gen
Imports GALROREN.Common
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Methods
Imports RalnoRo.WinForms.Helpers.StringHelper
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.Common.Mappers
Imports RalnoRo.Common.Interfaces
Imports RalnoRo.Common.Extensions
Imports RalnoRo.Core.Objects
Imports RalnoRo.Common.Helpers
Imports RalnoRo.SystemMessages.Methods
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
Imports Telerik.WinControls.UI.Commands
Imports Telerik.WinControls.UI.Data
Imports Telerik.WinControls
Imports FilterDescriptor = RalnoRo.WinForms.Structures.FilterDescriptor
Imports System.Text.Json

Namespace ClientInvoice.Details

Partial Public Class BusinessLogic

    ''' <summary>
    ''' Chooses the action from the button name the grid passes in, and names that match no case do
    ''' nothing. The edit branch reads the row argument, but the delete branch works on the grid's
    ''' CurrentRow, so delete relies on the clicked row being the current row.
    ''' </summary>
    Public Sub ClientInvoiceDebitLineGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Dim f = _cfg.Fields
        Select Case buttonName

            Case "CLIENTINVOICEDEBITLINEGRID_EDITCLIENTINVOICEDEBITLINEBUTTON"
                ' A row without a stored ID has nothing to open in the editor, so the click is
                ' ignored.
                If row.Value(Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID) Is Nothing Then Exit Select
                Dim editResult = App.MainForm.OpenDialog(GetType(ClientInvoiceDebitLine.Editor.Configuration), New ClientInvoiceDebitLine.Editor.SpawnParameters With {
                        .ClientInvoiceDebitLineID = row.Value(Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID)
                    })
                ' The screen is reloaded unless the dialog was cancelled and reports no
                ' row-version validation. A saved edit therefore refreshes the grid, and so does a
                ' cancel that carries a row-version check.
                If editResult.Result = DialogResult.Cancel AndAlso Not editResult.HasRowVersionValidation Then Exit Select
                _cfg.Refresh()
            Case "CLIENTINVOICEDEBITLINEGRID_DELETEBUTTON"
                ' A row that was not added in this session and has no ID is rejected with a
                ' message. The handler exits before anything is marked dirty.
                If f.ClientInvoiceDebitLineGrid.CurrentRow().IsAdded = False AndAlso f.ClientInvoiceDebitLineGrid.CurrentRow().Value(Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID) Is Nothing Then
                    MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                    Exit Sub
                End If
                ' An ID that is neither Nothing nor DBNull means the row is already stored, so
                ' delete flips its IsDeleted flag instead of removing it. Pressing delete twice
                ' restores the row. A row without an ID exists only in the grid and is removed at
                ' once.
                If Not (f.ClientInvoiceDebitLineGrid.CurrentRow().Value(Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID) Is Nothing OrElse f.ClientInvoiceDebitLineGrid.CurrentRow().Value(Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID) Is DBNull.Value) Then
                    f.ClientInvoiceDebitLineGrid.CurrentRow().Value(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISDELETED) = Not f.ClientInvoiceDebitLineGrid.CurrentRow().Value(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISDELETED)
                Else
                    f.ClientInvoiceDebitLineGrid.DeleteCurrentRow()
                End If
                ' The row is repainted so the toggled flag shows, and the grid is marked dirty.
                ' GridChanged is then raised so the rest of the screen reacts to the change.
                f.ClientInvoiceDebitLineGrid.RepaintCurrentRow()
                f.ClientInvoiceDebitLineGrid.IsDirty = True
                ClientInvoiceDebitLineGrid_GridChanged(f.ClientInvoiceDebitLineGrid, f.ClientInvoiceDebitLineGrid.CurrentRow)
        End Select
    End Sub

    ''' <summary>
    ''' Follows the same edit and delete rules as the debit-line handler, applied to the credit-line
    ''' grid and its ID column.
    ''' </summary>
    Public Sub ClientInvoiceCreditLineGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Dim f = _cfg.Fields
        Select Case buttonName

            Case "CLIENTINVOICECREDITLINEGRID_EDITCLIENTINVOICECREDITLINEBUTTON"
                ' A row without a stored credit-line ID cannot be opened in the editor, so the
                ' click is ignored.
                If row.Value(Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID) Is Nothing Then Exit Select
                Dim editResult = App.MainForm.OpenDialog(GetType(ClientInvoiceCreditLine.Editor.Configuration), New ClientInvoiceCreditLine.Editor.SpawnParameters With {
                        .ClientInvoiceCreditLineID = row.Value(Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID)
                    })
                ' The screen reloads after any outcome except a plain cancel with no row-version
                ' validation.
                If editResult.Result = DialogResult.Cancel AndAlso Not editResult.HasRowVersionValidation Then Exit Select
                _cfg.Refresh()
            Case "CLIENTINVOICECREDITLINEGRID_DELETEBUTTON"
                If f.ClientInvoiceCreditLineGrid.CurrentRow().IsAdded = False AndAlso f.ClientInvoiceCreditLineGrid.CurrentRow().Value(Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID) Is Nothing Then
                    MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                    Exit Sub
                End If
                ' A stored row, with an ID that is neither Nothing nor DBNull, is toggled between
                ' deleted and restored. An unsaved row is removed from the grid.
                If Not (f.ClientInvoiceCreditLineGrid.CurrentRow().Value(Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID) Is Nothing OrElse f.ClientInvoiceCreditLineGrid.CurrentRow().Value(Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID) Is DBNull.Value) Then
                    f.ClientInvoiceCreditLineGrid.CurrentRow().Value(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISDELETED) = Not f.ClientInvoiceCreditLineGrid.CurrentRow().Value(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISDELETED)
                Else
                    f.ClientInvoiceCreditLineGrid.DeleteCurrentRow()
                End If
                f.ClientInvoiceCreditLineGrid.RepaintCurrentRow()
                f.ClientInvoiceCreditLineGrid.IsDirty = True
                ClientInvoiceCreditLineGrid_GridChanged(f.ClientInvoiceCreditLineGrid, f.ClientInvoiceCreditLineGrid.CurrentRow)
        End Select
    End Sub

    ''' <summary>
    ''' The view button opens the file that the row's FileRefID points to. The delete button follows
    ''' the same soft-delete or remove rule used by the line grids.
    ''' </summary>
    Public Sub ClientInvoiceFileGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Dim f = _cfg.Fields
        Select Case buttonName

            Case "CLIENTINVOICEFILEGRID_VIEWFILEBUTTON"
                ' The FileRefID value is handed to the shared main-form helper exactly as stored
                ' in the row.
                MainFormHelpers.ViewItem(row.Value(Fields.ClientInvoiceFileGrid_Columns.FileRefID))
            Case "CLIENTINVOICEFILEGRID_DELETEBUTTON"
                If f.ClientInvoiceFileGrid.CurrentRow().IsAdded = False AndAlso f.ClientInvoiceFileGrid.CurrentRow().Value(Fields.ClientInvoiceFileGrid_Columns.ClientInvoiceFileID) Is Nothing Then
                    MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                    Exit Sub
                End If
                ' A file row with a stored ID is flagged as deleted, or restored on a second
                ' press. A row added in this session without an ID is removed.
                If Not (f.ClientInvoiceFileGrid.CurrentRow().Value(Fields.ClientInvoiceFileGrid_Columns.ClientInvoiceFileID) Is Nothing OrElse f.ClientInvoiceFileGrid.CurrentRow().Value(Fields.ClientInvoiceFileGrid_Columns.ClientInvoiceFileID) Is DBNull.Value) Then
                    f.ClientInvoiceFileGrid.CurrentRow().Value(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISDELETED) = Not f.ClientInvoiceFileGrid.CurrentRow().Value(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISDELETED)
                Else
                    f.ClientInvoiceFileGrid.DeleteCurrentRow()
                End If
                f.ClientInvoiceFileGrid.RepaintCurrentRow()
                f.ClientInvoiceFileGrid.IsDirty = True
                ClientInvoiceFileGrid_GridChanged(f.ClientInvoiceFileGrid, f.ClientInvoiceFileGrid.CurrentRow)
        End Select
    End Sub

    ''' <summary>
    ''' Reacts only when the clicked column is the error-button column and the row's error flag is
    ''' true. The flag value itself is used as the condition, so it must convert to Boolean. The
    ''' row's error text is shown, or a fallback message when that text compares equal to an empty
    ''' string.
    ''' </summary>
    Friend Sub ClientInvoiceQueryGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        Dim f = _cfg.Fields
        If column.Equals(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORFLAG) Then
            ' Under VB string comparison a Nothing value equals "", so a missing error text also
            ' leads to the fallback message.
            If row.Value(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORTEXT)))
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same error-button rule to the debit-line grid. The stored error text is shown,
    ''' or the fallback message when that text is empty.
    ''' </summary>
    Friend Sub ClientInvoiceDebitLineGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        Dim f = _cfg.Fields
        If column.Equals(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORFLAG) Then
            If row.Value(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORTEXT)))
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same error-button rule to the credit-line grid, with its own error flag and
    ''' error text columns.
    ''' </summary>
    Friend Sub ClientInvoiceCreditLineGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        Dim f = _cfg.Fields
        If column.Equals(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORFLAG) Then
            If row.Value(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORTEXT)))
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same error-button rule to the file grid, with its own error flag and error text
    ''' columns.
    ''' </summary>
    Friend Sub ClientInvoiceFileGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        Dim f = _cfg.Fields
        If column.Equals(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORFLAG) Then
            If row.Value(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORTEXT)))
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Permission comes from the first menu item of the grid's dropdown button. The view action
    ''' runs when that permission is Full, or when it is Modify and the item is neither a data
    ''' action nor modal. For example, Modify with IsDataAction True does nothing.
    ''' </summary>
    Friend Sub ClientInvoiceSummaryLineGrid_RowDoubleClick(sender As Object, row As GridRow)
        Dim f = _cfg.Fields
        If Fields.ClientInvoiceSummaryLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
            (Fields.ClientInvoiceSummaryLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Modify AndAlso
            Fields.ClientInvoiceSummaryLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction = False AndAlso
            Fields.ClientInvoiceSummaryLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal = False) Then
            ' Passes the view button's name to the summary grid's button handler, so a
            ' double-click does exactly what that menu item does.
            ClientInvoiceSummaryLineGrid_ButtonClick(sender, "CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' Opens the query editor on double-click under the same rule: Full permission, or Modify on a
    ''' button that is neither a data action nor modal.
    ''' </summary>
    Friend Sub ClientInvoiceQueryGrid_RowDoubleClick(sender As Object, row As GridRow)
        Dim f = _cfg.Fields
        If Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
            (Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify AndAlso
            Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.IsDataAction = False AndAlso
            Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.IsModal = False) Then
            ClientInvoiceQueryGrid_ButtonClick(sender, "CLIENTINVOICEQUERYGRID_EDITCLIENTINVOICEQUERYBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' Double-click opens the debit-line editor only when the edit button itself would be usable
    ''' under the Full, or restricted Modify, permission rule.
    ''' </summary>
    Friend Sub ClientInvoiceDebitLineGrid_RowDoubleClick(sender As Object, row As GridRow)
        Dim f = _cfg.Fields
        If Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
            (Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify AndAlso
            Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.IsDataAction = False AndAlso
            Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.IsModal = False) Then
            ClientInvoiceDebitLineGrid_ButtonClick(sender, "CLIENTINVOICEDEBITLINEGRID_EDITCLIENTINVOICEDEBITLINEBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' Double-click opens the credit-line editor under the same permission rule that applies to its
    ''' edit button.
    ''' </summary>
    Friend Sub ClientInvoiceCreditLineGrid_RowDoubleClick(sender As Object, row As GridRow)
        Dim f = _cfg.Fields
        If Fields.ClientInvoiceCreditLineGrid_Columns.EditClientInvoiceCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
            (Fields.ClientInvoiceCreditLineGrid_Columns.EditClientInvoiceCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify AndAlso
            Fields.ClientInvoiceCreditLineGrid_Columns.EditClientInvoiceCreditLineButton.IsDataAction = False AndAlso
            Fields.ClientInvoiceCreditLineGrid_Columns.EditClientInvoiceCreditLineButton.ControlPermissions.IsModal = False) Then
            ClientInvoiceCreditLineGrid_ButtonClick(sender, "CLIENTINVOICECREDITLINEGRID_EDITCLIENTINVOICECREDITLINEBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' Double-click views the file only when the view button's permission allows it, using the same
    ''' Full or restricted Modify rule.
    ''' </summary>
    Friend Sub ClientInvoiceFileGrid_RowDoubleClick(sender As Object, row As GridRow)
        Dim f = _cfg.Fields
        If Fields.ClientInvoiceFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
            (Fields.ClientInvoiceFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify AndAlso
            Fields.ClientInvoiceFileGrid_Columns.ViewFileButton.IsDataAction = False AndAlso
            Fields.ClientInvoiceFileGrid_Columns.ViewFileButton.ControlPermissions.IsModal = False) Then
            ClientInvoiceFileGrid_ButtonClick(sender, "CLIENTINVOICEFILEGRID_VIEWFILEBUTTON", row)
        End If
    End Sub

    ''' <summary>
    ''' Any edit to the field marks the whole screen dirty and recomputes permissions. The Finally
    ''' block checks the abort flag whether or not an exception was thrown, so an abort already set
    ''' on _cfg also closes the screen through the critical-error path.
    ''' </summary>
    Public Sub ClientPORefTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            Dim f = _cfg.Fields

            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(Nothing, Nothing)

        Catch tddEx As Structures.ScreenDataException
            ' This Catch must come before the general one, because VB uses the first Catch whose
            ' type matches. A ScreenDataException passes along its parameter text and user
            ' message, while any other exception is reported with less detail.
            _cfg.SetAbortAndClose(tddEx, tddEx.Message, tddEx.ParameterText, tddEx.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub




    ''' <summary>
    ''' Works like the text-change handlers, but also calls RefreshState after the permission
    ''' refresh.
    ''' </summary>
    Public Sub IsAccrueToActivityDatesCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            Dim f = _cfg.Fields

            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(Nothing, Nothing)

            ' RefreshState runs only for this checkbox and only after permissions have been
            ' recomputed.
            RefreshState()

        Catch tddEx As Structures.ScreenDataException
            _cfg.SetAbortAndClose(tddEx, tddEx.Message, tddEx.ParameterText, tddEx.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Marks the screen dirty and recomputes the main permissions whenever the text changes. Errors
    ''' go through the same abort-and-close path as the other handlers.
    ''' </summary>
    Public Sub SageInvoiceNoTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            Dim f = _cfg.Fields

            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(Nothing, Nothing)

        Catch tddEx As Structures.ScreenDataException
            _cfg.SetAbortAndClose(tddEx, tddEx.Message, tddEx.ParameterText, tddEx.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Dropping files marks the data binder dirty but refreshes the ClientInvoiceFile permission
    ''' set rather than the Main one.
    ''' </summary>
    Public Sub FileListBox_DragDrop(sender As Object, e As EventArgs)

        Try
            Dim f = _cfg.Fields

            _cfg.DataBinder.IsDirty = True

            ClientInvoiceFile_RefreshControlPermissions(Nothing, Nothing)

        Catch tddEx As Structures.ScreenDataException
            _cfg.SetAbortAndClose(tddEx, tddEx.Message, tddEx.ParameterText, tddEx.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the dirty state last applied to the main form. It starts False, so a first call on
    ''' clean data skips the modal block, and the first dirty call locks the form.
    ''' </summary>
    Dim _isDirty As Boolean
    ''' <summary>
    ''' Recomputes the form-wide modal state and this screen's button permissions from the data
    ''' binder's dirty flag and Main_IsValid.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Dim f = _cfg.Fields

        Dim isDirty = _cfg.DataBinder.IsDirty

        Dim isValid = True
        ' Validation runs on every call, even when nothing is dirty.
        If Main_IsValid() = False Then isValid = False

        ' The modal block runs only on a transition. For example, the first edit changes False to
        ' True and locks the form, later edits while still dirty skip the block, and a save or
        ' reload that clears the flag unlocks it.
        If isDirty <> _isDirty Then
            _isDirty = isDirty

            'Set modal state within MainForm
            App.MainForm.IsModal = isDirty

            Dim screenPermissions As PermissionType
            Dim actionPermissions As PermissionType

            ' While dirty, other windows and menus drop to Modify and the workflow action buttons
            ' are disabled until the data is clean again. When clean, everything returns to Full.
            If isDirty Then
                screenPermissions = PermissionType.Modify
                actionPermissions = PermissionType.Disabled
            Else
                screenPermissions = PermissionType.Full
                actionPermissions = PermissionType.Full
            End If

            App.MainForm.SetNonActiveWindows(screenPermissions)
            App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenPermissions
            App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenPermissions

            'Tab
            SetScreenTabModalPermissionType("Main", screenPermissions)


            'Action buttons
            f.RefreshClientInvoiceLineButton.ControlPermissions.ModalPermissionType = actionPermissions
            f.ClientInvoice_ConfirmedButton.ControlPermissions.ModalPermissionType = actionPermissions
            f.EditClientInvoice_StatementApprovedButton.ControlPermissions.ModalPermissionType = actionPermissions
            f.ClientInvoice_CancelButton.ControlPermissions.ModalPermissionType = actionPermissions
            f.Main_EditSalesOrderButton.ControlPermissions.ModalPermissionType = actionPermissions
            f.Main_ViewSalesOrderButton.ControlPermissions.ModalPermissionType = actionPermissions

        End If

        'SaveButtonPermissions

        If isDirty AndAlso isValid <> False Then
            ' Save is enabled only when the screen is both dirty and valid. Dirty but invalid
            ' data, or clean data, leaves it disabled.
            f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
        Else
            f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        'Cancel button
        If isDirty OrElse f.ClientInvoiceID.HasValue = False Then
            ' Cancel stays enabled while dirty or while the invoice has no ID yet, so a new
            ' invoice can always be abandoned even before any edit.
            f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
        Else
            f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

    End Sub

End Class

End Namespace
