' Drives the client invoice details screen's edit lock and validity checks. Each of the four grid
' refresh routines works out whether the bound record or its own grid has unsaved changes, and
' when that state flips it locks or unlocks the main form, its menus, the other screen tabs and
' the header action buttons. On every call it also sets Save and Cancel: Save is enabled only
' while there are changes and the grid passes its IsValid check. The IsValid functions scan grid
' rows before checking the current row, and GetState packs the current field flags into a State
' object in a fixed order.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Enums.TripEnums
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Controls.TripPal.Grids
Imports GALROREN.Main.Screens.ClientInvoice.Details.BusinessLogic.ClientInvoiceLine
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Services

Namespace ClientInvoice.Details
    Partial Public Class BusinessLogic



#Region "Refresh Permissions"

        ''' <summary>
        ''' Last dirty state acted on by the query-grid refresh. It starts False, so a first call on
        ''' a clean screen skips the lock block. The block runs again only when the computed dirty
        ''' state differs from this value.
        ''' </summary>
        Private pv As Boolean
        ''' <summary>
        ''' Last dirty state acted on by the debit-line refresh, compared and updated the same way
        ''' as the query flag but independently of it.
        ''' </summary>
        Private pw As Boolean
        ''' <summary>
        ''' Last dirty state acted on by the credit-line refresh, kept separately from the other
        ''' three flags.
        ''' </summary>
        Private px As Boolean
        ''' <summary>
        ''' Last dirty state acted on by the file refresh, kept separately from the other three
        ''' flags.
        ''' </summary>
        Private py As Boolean

#Disable Warning BC42105, BC42107
        ''' <summary>
        ''' Recomputes Save and Cancel availability on every call, but redoes the screen-wide lock
        ''' only when the dirty state changes. Repeated calls while the user keeps editing therefore
        ''' do not reapply the window, menu and tab permissions each time.
        ''' </summary>
        Public Sub ClientInvoiceQuery_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
#Enable Warning BC42105, BC42107


            With _cfg.Fields

                ' Dirty means that either the data binder holds unsaved edits or the query grid
                ' does; either one alone is enough to lock the screen.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                If _cfg.Fields.ClientInvoiceQueryGrid.IsDirty Then
                    isDirty = True
                End If

                ' Becomes False only when the query grid fails validation. It gates the Save
                ' button below but has no effect on the lock block.
                Dim concurrency As Boolean = True

                If Not ClientInvoiceQueryGrid_IsValid() Then
                    concurrency = False
                End If

                ' Example: pv is False and the user edits a cell, so isDirty is True and the block
                ' applies Delayed and Disabled. Later calls with isDirty still True skip the
                ' block. Once a save or cancel leaves the state clean, the block runs again and
                ' restores Normal.
                If Not isDirty = pv Then

                    ' Stored before the permissions are applied, so the next call compares against
                    ' the state now being set.
                    pv = isDirty

                    Dim modalPermissionType As PermissionType
                    Dim buttonPermission As PermissionType

                    ' The modal flag, the inactive windows and both menus are shared by all four
                    ' refresh routines, so whichever routine saw a change most recently decides
                    ' their state.
                    App.MainForm.IsModal = isDirty

                    If isDirty Then
                        modalPermissionType = PermissionType.Delayed
                        buttonPermission = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Normal
                        buttonPermission = PermissionType.Normal
                    End If

                    App.MainForm.SetNonActiveWindows(modalPermissionType)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                    ' Passes this tab's own name so every other tab on the screen takes the modal
                    ' type while this tab is left as it is.
                    SetScreenTabModalPermissionType("ClientInvoiceQuery", modalPermissionType)

                    ' Header actions become fully Disabled while dirty. Menus, other tabs and the
                    ' row buttons below get Delayed instead, and a clean state restores Normal for
                    ' both.
                    .RefreshClientInvoiceLineButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_ConfirmedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_CancelButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.ModalPermissionType = buttonPermission

                    ' Row-level grid buttons follow the modal type rather than the header button
                    ' type.
                    Fields.ClientInvoiceQueryGrid_Columns.EditFilesButton.ControlPermissions.ModalPermissionType = modalPermissionType

                    Fields.ClientInvoiceQueryGrid_Columns.EditClientInvoiceQueryButton.ControlPermissions.ModalPermissionType = modalPermissionType

                End If
                ' Save needs both unsaved changes and a valid grid. For example, a dirty grid
                ' containing a row whose validity column is False leaves Save Disabled.
                If isDirty AndAlso concurrency Then
                    .ClientInvoiceQuerySaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceQuerySaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Cancel stays available on a record with no ClientInvoiceID even when nothing has
                ' changed; otherwise it is available only while there are changes to discard.
                If isDirty OrElse Not .ClientInvoiceID.HasValue Then
                    .ClientInvoiceQueryCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceQueryCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Runs after the Save and Cancel settings so the grid applies the permission types
                ' just assigned.
                .ClientInvoiceQueryGrid.ApplyPermissionType()

            End With

        End Sub

#Disable Warning BC42105, BC42107
        ''' <summary>
        ''' Same flow as the query refresh, but driven by the debit-line grid's dirty state, its
        ''' validity check and the pw flag.
        ''' </summary>
        Public Sub ClientInvoiceDebitLine_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
#Enable Warning BC42105, BC42107


            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                If _cfg.Fields.ClientInvoiceDebitLineGrid.IsDirty Then
                    isDirty = True
                End If

                Dim concurrency As Boolean = True

                If Not ClientInvoiceDebitLineGrid_IsValid() Then
                    concurrency = False
                End If

                ' Only pw is compared here, so the flags kept by the other tabs' routines do not
                ' decide whether this block runs.
                If Not isDirty = pw Then

                    pw = isDirty

                    Dim modalPermissionType As PermissionType
                    Dim buttonPermission As PermissionType

                    App.MainForm.IsModal = isDirty

                    If isDirty Then
                        modalPermissionType = PermissionType.Delayed
                        buttonPermission = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Normal
                        buttonPermission = PermissionType.Normal
                    End If

                    App.MainForm.SetNonActiveWindows(modalPermissionType)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                    ' Keeps the debit-line tab out of the tab lock while every other tab receives
                    ' the modal type.
                    SetScreenTabModalPermissionType("ClientInvoiceDebitLine", modalPermissionType)

                    .RefreshClientInvoiceLineButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_ConfirmedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_CancelButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.ModalPermissionType = buttonPermission

                    ' The row edit button takes the modal type, matching the row buttons in the
                    ' other grids.
                    Fields.ClientInvoiceDebitLineGrid_Columns.EditClientInvoiceDebitLineButton.ControlPermissions.ModalPermissionType = modalPermissionType

                End If
                ' Save requires changes plus a debit-line grid that passes
                ' ClientInvoiceDebitLineGrid_IsValid.
                If isDirty AndAlso concurrency Then
                    .ClientInvoiceDebitLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceDebitLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Same Cancel rule as the query grid: available for a record without an ID, or
                ' while there are changes.
                If isDirty OrElse Not .ClientInvoiceID.HasValue Then
                    .ClientInvoiceDebitLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceDebitLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Pushes the permission types set above into the debit-line grid.
                .ClientInvoiceDebitLineGrid.ApplyPermissionType()

            End With

        End Sub

#Disable Warning BC42105, BC42107
        ''' <summary>
        ''' Same flow as the query refresh, applied to the credit-line grid, its validity check and
        ''' the px flag.
        ''' </summary>
        Public Sub ClientInvoiceCreditLine_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
#Enable Warning BC42105, BC42107


            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                If _cfg.Fields.ClientInvoiceCreditLineGrid.IsDirty Then
                    isDirty = True
                End If

                Dim concurrency As Boolean = True

                If Not ClientInvoiceCreditLineGrid_IsValid() Then
                    concurrency = False
                End If

                ' Only px is compared here, so this block reacts just to dirty-state changes this
                ' routine itself observes.
                If Not isDirty = px Then

                    px = isDirty

                    Dim modalPermissionType As PermissionType
                    Dim buttonPermission As PermissionType

                    App.MainForm.IsModal = isDirty

                    If isDirty Then
                        modalPermissionType = PermissionType.Delayed
                        buttonPermission = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Normal
                        buttonPermission = PermissionType.Normal
                    End If

                    App.MainForm.SetNonActiveWindows(modalPermissionType)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                    ' Keeps the credit-line tab out of the tab lock while every other tab receives
                    ' the modal type.
                    SetScreenTabModalPermissionType("ClientInvoiceCreditLine", modalPermissionType)

                    .RefreshClientInvoiceLineButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_ConfirmedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_CancelButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.ModalPermissionType = buttonPermission

                    Fields.ClientInvoiceCreditLineGrid_Columns.EditClientInvoiceCreditLineButton.ControlPermissions.ModalPermissionType = modalPermissionType

                End If
                ' Save requires changes plus a credit-line grid that passes
                ' ClientInvoiceCreditLineGrid_IsValid.
                If isDirty AndAlso concurrency Then
                    .ClientInvoiceCreditLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceCreditLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Cancel is available for a record without an ID, or while there are changes to
                ' discard.
                If isDirty OrElse Not .ClientInvoiceID.HasValue Then
                    .ClientInvoiceCreditLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceCreditLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Pushes the permission types set above into the credit-line grid.
                .ClientInvoiceCreditLineGrid.ApplyPermissionType()

            End With

        End Sub

#Disable Warning BC42105, BC42107
        ''' <summary>
        ''' Follows the same flow using the py flag, but also lets the caller's userInteractionType
        ''' choose which file controls take the modal type. Unlike the other routines, it sets no
        ''' add button.
        ''' </summary>
        Public Sub ClientInvoiceFile_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
#Enable Warning BC42105, BC42107


            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                If _cfg.Fields.ClientInvoiceFileGrid.IsDirty Then
                    isDirty = True
                End If

                Dim concurrency As Boolean = True

                If Not ClientInvoiceFileGrid_IsValid() Then
                    concurrency = False
                End If

                ' Only py is compared here, so the file controls are relocked only when this
                ' routine sees the dirty state change.
                If Not isDirty = py Then

                    py = isDirty

                    Dim modalPermissionType As PermissionType
                    Dim buttonPermission As PermissionType

                    App.MainForm.IsModal = isDirty

                    If isDirty Then
                        modalPermissionType = PermissionType.Delayed
                        buttonPermission = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Normal
                        buttonPermission = PermissionType.Normal
                    End If

                    App.MainForm.SetNonActiveWindows(modalPermissionType)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                    SetScreenTabModalPermissionType("ClientInvoiceFile", modalPermissionType)

                    .RefreshClientInvoiceLineButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_ConfirmedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.ModalPermissionType = buttonPermission
                    .ClientInvoice_CancelButton.ControlPermissions.ModalPermissionType = buttonPermission

                    ' FileListBox updates only the list box, Grid only the file grid, and Both
                    ' updates the two of them. Any other value leaves both controls as they are.
                    Select Case userInteractionType
                        Case UserInteractionType.FileListBox
                            .FileListBox.ControlPermissions.ModalPermissionType = modalPermissionType
                        Case UserInteractionType.Grid
                            .ClientInvoiceFileGrid.ControlPermissions.ModalPermissionType = modalPermissionType
                        Case UserInteractionType.Both
                            .ClientInvoiceFileGrid.ControlPermissions.ModalPermissionType = modalPermissionType
                            .FileListBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    End Select

                    ' The view button in each file row follows the modal type.
                    Fields.ClientInvoiceFileGrid_Columns.ViewFileButton.ControlPermissions.ModalPermissionType = modalPermissionType

                End If

                ' Save requires changes plus a file grid that passes
                ' ClientInvoiceFileGrid_IsValid.
                If isDirty AndAlso concurrency Then
                    .ClientInvoiceFileSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceFileSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Cancel is available for a record without an ID, or while there are changes to
                ' discard.
                If isDirty OrElse Not .ClientInvoiceID.HasValue Then
                    .ClientInvoiceFileCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .ClientInvoiceFileCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Pushes the permission types set above into the file grid.
                .ClientInvoiceFileGrid.ApplyPermissionType()

            End With

        End Sub

#End Region

        ''' <summary>
        ''' Applies one modal permission type to each of the ten tabs except the one whose name
        ''' equals excludeScreenTab. A name that matches none of them, such as a misspelling, gives
        ''' every tab the type, including the calling tab itself.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceSummaryLine" Then
                    .ClientInvoiceSummaryLineTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceQuery" Then
                    .ClientInvoiceQueryTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceDebitLine" Then
                    .ClientInvoiceDebitLineTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceCreditLine" Then
                    .ClientInvoiceCreditLineTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceFile" Then
                    .ClientInvoiceFileTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceEmail" Then
                    .ClientInvoiceEmailTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceNominalBreakdown" Then
                    .ClientInvoiceNominalBreakdownTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "ClientInvoiceJournal" Then
                    .ClientInvoiceJournalTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "AuditTrail" Then
                    .AuditTrailTab.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With

        End Sub


        ''' <summary>
        ''' Header validity depends only on whether a client is set; a missing ClientID makes it
        ''' False.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If Not .ClientID.HasValue Then Return False

                Return True

            End With

        End Function

        ''' <summary>
        ''' A disabled grid, or one with no data table, counts as valid, so it never blocks Save.
        ''' </summary>
        Public Function ClientInvoiceQueryGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ClientInvoiceQueryGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ClientInvoiceQueryGrid.Data Is Nothing Then Return True
                Dim g As System.Data.EnumerableRowCollection(Of System.Data.DataRow) = .ClientInvoiceQueryGrid.Data.AsEnumerable()

                ' True when any row's validity column holds False. This scans every row in the
                ' grid's data, not just the row being edited.
                Dim badRows As Boolean = g.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISVALID.ColumnName))

                ' With no flagged rows, a dirty grid gets a further check on its current row,
                ' while a clean grid with no flagged rows is valid.
                If Not badRows AndAlso .ClientInvoiceQueryGrid.IsDirty Then
                    Return ClientInvoiceQueryGrid_RowIsValid(.ClientInvoiceQueryGrid.CurrentRow(True))
                Else
                    Return Not badRows
                End If

            End With

        End Function

        ''' <summary>
        ''' Returns False when no row is supplied, so a dirty query grid with no current row counts
        ''' as invalid and Save stays Disabled.
        ''' </summary>
        Public Function ClientInvoiceQueryGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

                Dim IsDeleted As Boolean = row.ValidationValue(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISDELETED)

                Return True

            End With

        End Function

        ''' <summary>
        ''' Same checks as the query grid, applied to the debit-line grid's data and validity
        ''' column.
        ''' </summary>
        Public Function ClientInvoiceDebitLineGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ClientInvoiceDebitLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ClientInvoiceDebitLineGrid.Data Is Nothing Then Return True
                Dim g As System.Data.EnumerableRowCollection(Of System.Data.DataRow) = .ClientInvoiceDebitLineGrid.Data.AsEnumerable()

                Dim badRows As Boolean = g.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISVALID.ColumnName))

                ' A dirty grid with no flagged rows is judged by its current debit-line row.
                If Not badRows AndAlso .ClientInvoiceDebitLineGrid.IsDirty Then
                    Return ClientInvoiceDebitLineGrid_RowIsValid(.ClientInvoiceDebitLineGrid.CurrentRow(True))
                Else
                    Return Not badRows
                End If

            End With

        End Function

        ''' <summary>
        ''' Returns False when no row is supplied, which keeps debit-line Save Disabled in that
        ''' case.
        ''' </summary>
        Public Function ClientInvoiceDebitLineGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

                Dim IsDeleted As Boolean = row.ValidationValue(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISDELETED)

                Return True

            End With

        End Function

        ''' <summary>
        ''' Same checks as the query grid, applied to the credit-line grid's data and validity
        ''' column.
        ''' </summary>
        Public Function ClientInvoiceCreditLineGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ClientInvoiceCreditLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ClientInvoiceCreditLineGrid.Data Is Nothing Then Return True
                Dim g As System.Data.EnumerableRowCollection(Of System.Data.DataRow) = .ClientInvoiceCreditLineGrid.Data.AsEnumerable()

                Dim badRows As Boolean = g.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISVALID.ColumnName))

                ' A dirty grid with no flagged rows is judged by its current credit-line row.
                If Not badRows AndAlso .ClientInvoiceCreditLineGrid.IsDirty Then
                    Return ClientInvoiceCreditLineGrid_RowIsValid(.ClientInvoiceCreditLineGrid.CurrentRow(True))
                Else
                    Return Not badRows
                End If

            End With

        End Function

        ''' <summary>
        ''' Returns False when no row is supplied, which keeps credit-line Save Disabled in that
        ''' case.
        ''' </summary>
        Public Function ClientInvoiceCreditLineGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

                Dim IsDeleted As Boolean = row.ValidationValue(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISDELETED)

                Return True

            End With

        End Function

        ''' <summary>
        ''' Same checks as the query grid, applied to the file grid's data and validity column.
        ''' </summary>
        Public Function ClientInvoiceFileGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ClientInvoiceFileGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ClientInvoiceFileGrid.Data Is Nothing Then Return True
                Dim g As System.Data.EnumerableRowCollection(Of System.Data.DataRow) = .ClientInvoiceFileGrid.Data.AsEnumerable()

                Dim badRows As Boolean = g.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISVALID.ColumnName))

                ' A dirty grid with no flagged rows is judged by its current file row.
                If Not badRows AndAlso .ClientInvoiceFileGrid.IsDirty Then
                    Return ClientInvoiceFileGrid_RowIsValid(.ClientInvoiceFileGrid.CurrentRow(True))
                Else
                    Return Not badRows
                End If

            End With

        End Function

        ''' <summary>
        ''' Returns False when no row is supplied, which keeps file Save Disabled in that case.
        ''' </summary>
        Public Function ClientInvoiceFileGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

                Dim IsDeleted As Boolean = row.ValidationValue(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISDELETED)

                Return True

            End With

        End Function

        ''' <summary>
        ''' Builds a State from the current field values, passed by position, so the order of these
        ''' arguments must match the State constructor. IsComplete and IsManual are each tested for
        ''' both True and False, which gives separate flags for each case.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                ' The fourth flag is True when the summary-line cache has no item or IsEmpty
                ' judges its data empty. The fifteenth flag combines "no open query" with either
                ' "not manual" or a statement version above 0. For example, a manual invoice at
                ' version 0 yields False, and at version 2 yields True when there is no open
                ' query.
                Return New State(
                    Not .ClientInvoiceID.HasValue,
                    .ClientInvoiceID.HasValue,
                    ExactMatch(.HasClientInvoiceEmail, False),
                    ClientInvoiceSummaryLineGrid_DATA.CacheItem Is Nothing OrElse IsEmpty(ClientInvoiceSummaryLineGrid_DATA.CacheItem.Data),
                    ExactMatch(.IsComplete, True),
                    ExactMatch(.IsInvoiceConfirmed, True),
                    ExactMatch(.IsManual, True),
                    ExactMatch(.IsAccrueToActivityDatesCheckBox.IsChecked, False),
                    ExactMatch(.IsComplete, False),
                    ExactMatch(.IsInvoiceGroup, False),
                    ExactMatch(.IsInvoiceSent, False),
                    ExactMatch(.IsManual, False),
                    ExactMatch(.IsManufacturerClient, False),
                    ExactMatch(.IsSeparate, False),
                    ExactMatch(.IsStatementOpenQuery, False) AndAlso (ExactMatch(.IsManual, False) OrElse GreaterThan(.StatementVersionNoTextBox.Value, 0)),
                    ExactMatch(.IsStatementApprovalExceeded, True),
                    ExactMatch(.IsStatementApprovalWarning, True),
                    ExactMatch(.IsStatementCancelled, True),
                    ExactMatch(.IsStatementConfirmed, True),
                    ExactMatch(.IsStatementConfirmedPendingFile, True),
                    ExactMatch(.IsStatementOpenQuery, True),
                    ExactMatch(.IsStatementPending, True),
                    ExactMatch(.IsStatementPendingMissingPrices, True)
        )

            End With

        End Function


    End Class



End Namespace
