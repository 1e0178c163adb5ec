' Drives the undo-dispatch-approval import details screen: its button clicks, tab and grid
' refreshes, key handling and which controls are shown for the current import state. Every member
' works through the shared Configuration object, which supplies the fields, custom methods, data
' binder, refresh and abort-and-close handling. RefreshState builds a State snapshot from the
' import flags and then hides tabs and buttons from it, using a fixed order of reset, set and
' apply. Commit and cancel first run a custom pre-navigation hook, and open the dispatch order
' details screen only when that hook succeeds. Discarding invalid rows asks for confirmation,
' calls a stored procedure and then refreshes the screen.
Namespace UndoDispatchApprovalImport.Details

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration. It is the only route to fields, custom methods, data
        ''' binder, BusinessLogic and the abort flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Snapshot saved by RefreshState. It stays Nothing until RefreshState has run at least
        ''' once.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Any tab change reloads the whole screen through the configuration, not just the newly
        ''' selected tab.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Commit navigation is gated by the custom pre-navigation hook. Apart from opening the
        ''' dispatch order screen, anything this button does happens inside that hook.
        ''' </summary>
        Public Sub COMMITIMPORTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' A result with Success False stops navigation, and a message is shown only
                    ' when the hook supplied one.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "COMMITIMPORTBUTTON_Click")
                    Exit Sub
                End Try

                ' The dispatch order details screen is opened for the same DispatchOrderID, which
                ' is passed as a spawn parameter.
                RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.DispatchOrder.Details.Configuration), New Screens.DispatchOrder.Details.SpawnParameters With {
                    .DispatchOrderID = _cfg.Fields.DispatchOrderID
                    }, False)

            End With
        End Sub

        ''' <summary>
        ''' Follows the same flow as commit, but runs the cancel pre-navigation hook first. When the
        ''' hook succeeds, this button also ends on the dispatch order details screen.
        ''' </summary>
        Public Sub CANCELIMPORTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "CANCELIMPORTBUTTON_Click")
                    Exit Sub
                End Try

                RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.DispatchOrder.Details.Configuration), New Screens.DispatchOrder.Details.SpawnParameters With {
                    .DispatchOrderID = _cfg.Fields.DispatchOrderID
                    }, False)

            End With
        End Sub

        Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                ' Goes through the configuration's BusinessLogic reference and ignores the Boolean
                ' result, because the called function already shows errors and refreshes the
                ' screen.
                _cfg.BusinessLogic.UndoDispatchApprovalImport_DeleteInvalid()

            End With
        End Sub

        Public Sub ExportUndoDispatchApprovalImportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Try
                    ' The report title combines the dispatch order's full name with the system
                    ' date, formatted as day, full month name and four-digit year. The report is
                    ' scoped to the current DispatchOrderID.
                    Dim reportHelper As New Reporting.Helpers.ReportHelper(New Common.Reports.UndoDispatchApprovalImport.Excel.Report(String.Format("Invalid Undo Dispatch Approval Report - {0} - {1:dd MMMM yyyy}", .DispatchOrderFullName, APSV.SysDate), .DispatchOrderID))
                    ' OpenAsExcel reports failure by returning False, and its ErrorMessage is
                    ' shown to the user instead of an exception being thrown.
                    If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If
                Catch ex As Common.Structures.CacheItemException
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "ExportUndoDispatchApprovalImportButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "ExportUndoDispatchApprovalImportButton_Click")
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub
                End Try

            End With
        End Sub

        ''' <summary>
        ''' F11 and Alt+C are recognised but only cause an early return, so no key currently
        ''' triggers an action here.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = System.Windows.Forms.Keys.F11 Then
                        Exit Sub
                    End If

                    ' The comparison binds before And, so this is a Boolean And between the Alt
                    ' modifier and the C key test.
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
                        Exit Sub
                    End If
                End With
            Catch s As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "KeyDown")
            Finally
                ' The flag is checked on every exit, not only after a catch, so an abort flag set
                ' elsewhere is also reported here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The grid is initialised lazily on first use. Data is reloaded only while the screen is
        ''' still initialising, when the grid is dirty, or when its cached data is no longer valid.
        ''' </summary>
        Public Sub RefreshGrids_UndoDispatchApproval_ValidImportTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.UndoDispatchApproval_ValidImportGrid.IsInitialised Then
                _cfg.Fields.UndoDispatchApproval_ValidImportGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.UndoDispatchApproval_ValidImportGrid.IsDirty OrElse Not UndoDispatchApproval_ValidImportGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_UndoDispatchApproval_ValidImportGrid()
                ' After a reload the grid's dependency permission is forced to view-only, so the
                ' rows can be seen but not edited in place.
                _cfg.Fields.UndoDispatchApproval_ValidImportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.ViewOnly
            End If
        End Sub

        ''' <summary>
        ''' Mirrors the valid-rows refresh with the same three reload conditions, applied to the
        ''' invalid-rows grid and its own cached data.
        ''' </summary>
        Public Sub RefreshGrids_UndoDispatchApproval_InvalidImportTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.UndoDispatchApproval_InvalidImportGrid.IsInitialised Then
                _cfg.Fields.UndoDispatchApproval_InvalidImportGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.UndoDispatchApproval_InvalidImportGrid.IsDirty OrElse Not UndoDispatchApproval_InvalidImportGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_UndoDispatchApproval_InvalidImportGrid()
                _cfg.Fields.UndoDispatchApproval_InvalidImportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.ViewOnly
            End If
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by name. Only the edit button is handled, and any other
        ''' button name does nothing.
        ''' </summary>
        Public Sub UndoDispatchApproval_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As Controls.Grids.GridRow)
            With _cfg.Fields

                Select Case buttonName

                    Case "UNDODISPATCHAPPROVAL_INVALIDIMPORTGRID_EDITUNDODISPATCHAPPROVALIMPORTBUTTON"
                        Try
                            ' The custom method's message is shown whether or not it succeeded,
                            ' since Success is not checked in this branch.
                            _cfg.CustomMethodResult = _cfg.CustomMethods.UndoDispatchApproval_InvalidImportGrid_EditUndoDispatchApprovalImportButton_Click(sender, row)
                            If _cfg.CustomMethodResult.HasMessage Then
                                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                            End If
                        Catch ex As Exception
                            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "UndoDispatchApproval_InvalidImportGrid_ButtonClick")
                            Exit Sub
                        End Try

                End Select

            End With
        End Sub

        ''' <summary>
        ''' A double-click acts as the edit button when that button is view-only, or when it has
        ''' full control and is neither a data action nor modal.
        ''' </summary>
        Friend Sub UndoDispatchApproval_InvalidImportGrid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
            With _cfg.Fields

                If Fields.UndoDispatchApproval_InvalidImportGrid_Columns.EditUndoDispatchApprovalImportButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ViewOnly _
                    OrElse (Fields.UndoDispatchApproval_InvalidImportGrid_Columns.EditUndoDispatchApprovalImportButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.FullControl AndAlso Not Fields.UndoDispatchApproval_InvalidImportGrid_Columns.EditUndoDispatchApprovalImportButton.IsDataAction AndAlso Not Fields.UndoDispatchApproval_InvalidImportGrid_Columns.EditUndoDispatchApprovalImportButton.ControlPermissions.IsModal) Then
                    UndoDispatchApproval_InvalidImportGrid_ButtonClick(sender, "UNDODISPATCHAPPROVAL_INVALIDIMPORTGRID_EDITUNDODISPATCHAPPROVALIMPORTBUTTON", row)
                End If

            End With
        End Sub

        ''' <summary>
        ''' Builds the state from nullable flags using exact matches. The fourth argument takes the
        ''' invalid-import flag when the valid-import flag is not exactly False, and True otherwise.
        ''' For example, valid True and invalid False give False, while valid False gives True. If
        ''' that branch reads an invalid-import flag of Nothing, .Value throws, and RefreshState's
        ''' catch routes that into abort-and-close.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                        GeneralHelpers.ExactMatch(.HasNoUndoDispatchApprovalImport, True),
                        GeneralHelpers.ExactMatch(.HasUndoDispatchApprovalImport_InvalidImport, False),
                        GeneralHelpers.ExactMatch(.HasUndoDispatchApprovalImport_ValidImport, False),
                        If(Not GeneralHelpers.ExactMatch(.HasUndoDispatchApprovalImport_ValidImport, False), .HasUndoDispatchApprovalImport_InvalidImport, True).Value
                    )
            End With
        End Function

        ''' <summary>
        ''' Visibility depends on a strict order. Every affected control is reset first so hides
        ''' from the previous state do not persist. Hidden is then set only where the new state
        ''' calls for it, and finally the permissions are applied to the controls.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    _currentState = GetState()

                    .UndoDispatchApproval_ValidImportTab.ControlPermissions.ResetState()
                    .UndoDispatchApproval_InvalidImportTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .UndoDispatchApproval_InvalidImportTab.Name Then
                        .UndoDispatchApproval_InvalidImportTab.ControlPermissions.ResetState()
                    End If
                    .CommitImportButton.ControlPermissions.ResetState()
                    .CancelImportButton.ControlPermissions.ResetState()
                    .DiscardInvalidRowsButton.ControlPermissions.ResetState()
                    .ExportUndoDispatchApprovalImportButton.ControlPermissions.ResetState()

                    ' When there is no invalid import, the invalid tab is hidden. If that tab was
                    ' selected, the default tab is selected instead so the user is not left on a
                    ' hidden page.
                    If _currentState.HasNoUndoDispatchApprovalImport_InvalidImport Then
                        .UndoDispatchApproval_InvalidImportTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                        If .Tabs.SelectedTab = .UndoDispatchApproval_InvalidImportTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If
                    End If

                    ' Commit stays visible only when the combined valid-or-invalid flag in the
                    ' state is False.
                    If _currentState.HasNoValidImportOrInvalidImport Then
                        .CommitImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    If _currentState.HasNoUndoDispatchApprovalImport Then
                        .CancelImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    ' Discard is hidden when either the invalid or the valid import is missing, so
                    ' it shows only when both exist.
                    If _currentState.HasNoUndoDispatchApprovalImport_InvalidImport Then
                        .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    If _currentState.HasNoUndoDispatchApprovalImport_ValidImport Then
                        .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    ' Exporting is only offered while invalid rows exist, which matches the
                    ' invalid-rows report it produces.
                    If _currentState.HasNoUndoDispatchApprovalImport_InvalidImport Then
                        .ExportUndoDispatchApprovalImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    ' Until these apply calls run, the StatePermissionType values set above have
                    ' no effect on the controls.
                    .CommitImportButton.ControlPermissions.ApplyPermissionType()
                    .CancelImportButton.ControlPermissions.ApplyPermissionType()
                    .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                    .ExportUndoDispatchApprovalImportButton.ControlPermissions.ApplyPermissionType()

                    .UndoDispatchApproval_ValidImportTab.ControlPermissions.ApplyPermissionType()
                    .UndoDispatchApproval_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .UndoDispatchApproval_InvalidImportTab.Name Then
                        .UndoDispatchApproval_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                    End If
                End With
            Catch s As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Tab captions show row counts only once a dispatch order is loaded. The counts are read
        ''' from the cached single values for valid and invalid import counts, so a cached valid
        ''' count of 12 gives "Valid Rows (12)".
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                If .DispatchOrderID IsNot Nothing Then
                    .Tabs.SetCaption("UndoDispatchApproval_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DispatchOrder.Fields.UNDODISPATCHAPPROVALIMPORT_VALIDCOUNT, True) & ")")
                    .Tabs.SetCaption("UndoDispatchApproval_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DispatchOrder.Fields.UNDODISPATCHAPPROVALIMPORT_INVALIDCOUNT, True) & ")")
                Else
                    ' With no dispatch order loaded, the captions drop the count entirely.
                    .Tabs.SetCaption("UndoDispatchApproval_ValidImport", "Valid Rows")
                    .Tabs.SetCaption("UndoDispatchApproval_InvalidImport", "Invalid Rows")
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns False when the user declines or the procedure fails, and True otherwise.
        ''' Declining returns before any database call and before the refresh.
        ''' </summary>
        Friend Function UndoDispatchApprovalImport_DeleteInvalid() As Boolean
            With _cfg.Fields

                ' The message embeds two line breaks between its first sentence and the
                ' explanation of what discarding does.
                Dim confirmationMessage As String = String.Format("Are you sure you want to discard all invalid row(s)?{0}All discarded invalid rows will not be included in the final import. Alternatively you could cancel the import, correct the Excel file and try importing again.", vbNewLine & vbNewLine)
                If Not String.IsNullOrEmpty(confirmationMessage) Then
                    If MessageBoxHelper.ShowYesNo(confirmationMessage, False) = DialogResult.No Then
                        Return False
                    End If
                End If

                Dim isSuccess As Boolean = True

                ' The delete is scoped to the current DispatchOrderID, so it removes invalid rows
                ' only for this dispatch order.
                Dim result As DAL.Framework.ProcResult = APSV.DataLayer.UndoDispatchApprovalImport_DeleteInvalid.Execute(
                                                                            .DispatchOrderID
                                                                           )

                If Not result.Success Then
                    isSuccess = False
                    ' Only non-validation failures are logged. Validation failures are just shown
                    ' to the user through the message box below.
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\UndoDispatchApprovalImport\UndoDispatchApprovalImport.Details\BusinessLogic.vb", "UndoDispatchApprovalImport_DeleteInvalid")
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' The screen is refreshed after both success and failure, so the grids, counts and
                ' button visibility match whatever the procedure left in the data.
                _cfg.Refresh()
                Return isSuccess

            End With
        End Function

    End Class

End Namespace
