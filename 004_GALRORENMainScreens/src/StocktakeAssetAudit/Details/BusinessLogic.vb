' Handles the user actions and state rules of the stocktake asset audit import screen, holding
' only the screen configuration and the last computed State. The Controller attaches the button
' and grid handlers here. Commit and cancel first run a custom method, and open the stocktake
' details screen on its asset audit tab only if that method succeeds without throwing.
' RefreshState derives a State from the field flags, sets NoAccess state permissions on the
' buttons and the invalid-rows tab, and then applies them. The configuration's Refresh calls the
' grid refresh for the selected tab, then RefreshState, then ApplyTabCount, in that order.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports ScreenConfig = GALROREN.Main.Screens.StocktakeAssetAudit.Details

Namespace StocktakeAssetAudit.Details

    Public Class BusinessLogic

#Region " Variable Declarations "

        ' ReSharper disable NotAccessedField.Local
        Private ReadOnly _cfg As ScreenConfig.Configuration
        ' ReSharper restore NotAccessedField.Local

        Private _currentState As State

#End Region

#Region " Properties "

        ''' <summary>
        ''' Holds the snapshot from the most recent RefreshState; until RefreshState first runs, it
        ''' keeps the structure's default, with every flag False.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Keeps the owning configuration; every handler reaches fields, data binder and custom
        ''' methods through it.
        ''' </summary>
        Public Sub New(ByVal config As ScreenConfig.Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Bound to the tabs' TabChanged event; a full Refresh rebinds the newly selected tab's
        ''' grid, recomputes state and updates the tab captions.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)

            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' Runs the commit custom method, which asks for confirmation and calls the data layer. A
        ''' result without Success stops here and shows its UserMessage only when HasMessage is set.
        ''' An exception is logged and also stops, so the stocktake screen opens only after a
        ''' successful commit.
        ''' </summary>
        Public Sub COMMITIMPORTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim f As ScreenConfig.Fields = _cfg.Fields

            Try

                _cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)
                If _cfg.CustomMethodResult.Success = False Then
                    If _cfg.CustomMethodResult.HasMessage = True Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            ' Opens the stocktake details screen for the same StocktakeID with its asset audit tab
            ' flag set; on the success path the custom method has already closed this screen.
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Stocktake.Details.Configuration), New GALROREN.Main.Screens.Stocktake.Details.SpawnParameters() With {.IsStocktakeAssetAuditTab = True, .StocktakeID = _cfg.Fields.StocktakeID}, False)

        End Sub

        ''' <summary>
        ''' Follows the same flow as the commit handler, except that its custom method only deletes
        ''' the pending import before the stocktake screen opens.
        ''' </summary>
        Public Sub CANCELIMPORTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim f As ScreenConfig.Fields = _cfg.Fields

            Try

                _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)
                If _cfg.CustomMethodResult.Success = False Then
                    If _cfg.CustomMethodResult.HasMessage = True Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Stocktake.Details.Configuration), New GALROREN.Main.Screens.Stocktake.Details.SpawnParameters() With {.IsStocktakeAssetAuditTab = True, .StocktakeID = _cfg.Fields.StocktakeID}, False)

        End Sub

        ''' <summary>
        ''' Delegates to StocktakeAssetAuditImport_DeleteInvalid, which asks for confirmation; its
        ''' Boolean result is ignored here, and any exception it rethrows is not caught in this
        ''' handler.
        ''' </summary>
        Public Sub DiscardInvalidRowsButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim f As ScreenConfig.Fields = _cfg.Fields

            ' We call this as some logic is shared. This also calls Refresh()
            _cfg.BusinessLogic.StocktakeAssetAuditImport_DeleteInvalid()

        End Sub

        ''' <summary>
        ''' A CacheItemException shows its user message after logging. Any other exception is
        ''' logged and shown. A False result from OpenAsExcel shows the helper's error text.
        ''' </summary>
        Public Sub ExportStocktakeAssetAudit_InvalidImportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim f As ScreenConfig.Fields = _cfg.Fields
            Dim helper As ReportHelper

            Try
                ' Builds the invalid-import Excel report for the current StocktakeID and hands it
                ' to ReportHelper to open.
                helper = New ReportHelper(New GALROREN.Common.Reports.StocktakeAssetAudit_InvalidImport.Excel.Report(f.StocktakeID))

                If helper.OpenAsExcel() = False Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(helper.ErrorMessage)
                End If

            Catch cdEx As GALROREN.Common.Structures.CacheItemException
                MainForm.LogCustomMethodException(cdEx)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(cdEx.UserErrorMessage)
                Exit Sub
            Catch Ex As Exception
                MainForm.LogCustomMethodException(Ex)
                MessageBoxHelper.ShowOK(Ex.Message)
                Exit Sub
            End Try

            f = Nothing

        End Sub

        ''' <summary>
        ''' Called from the configuration's KeyDown override. The F11 and Alt+C checks end the
        ''' handler early with no further work. Any exception marks the screen for abort and close,
        ''' and the Finally block raises the screen critical error whenever IsAbortAndClose is set
        ''' when the handler ends.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Dim f As ScreenConfig.Fields

            Try

                f = _cfg.Fields

                ' F11 to refresh screen
                If e.KeyCode = System.Windows.Forms.Keys.F11 Then
                    Exit Sub
                End If

                ' ALT+C to close
                If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
                    Exit Sub
                End If

            Catch sdEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
                Exit Sub
            Catch Ex As Exception
                _cfg.SetAbortAndClose(Ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose = True Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Initialises the valid-rows grid on first use, then rebinds it only when the screen is
        ''' not yet initialised, the grid is dirty or its data cache is invalid. For example, during
        ''' the Refresh called from ShowScreen, IsInitialised is still False, so the grid is always
        ''' rebound. The dependency permission is set to Update only after a rebind.
        ''' </summary>
        Public Sub RefreshGrids_StocktakeAssetAudit_ValidImportTab(ByVal sender As Object, ByVal e As EventArgs)

            Dim f As ScreenConfig.Fields = _cfg.Fields
            Dim db As ScreenConfig.DataBinder = _cfg.DataBinder

            If f.StocktakeAssetAudit_ValidImportGrid.IsInitialised = False Then f.StocktakeAssetAudit_ValidImportGrid.Initialise()
            If _cfg.IsInitialised = False OrElse f.StocktakeAssetAudit_ValidImportGrid.IsDirty OrElse ScreenConfig.StocktakeAssetAudit_ValidImportGrid_DATA.IsValid = False Then
                db.Refresh_StocktakeAssetAudit_ValidImportGrid()
                f.StocktakeAssetAudit_ValidImportGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
            End If

        End Sub

        ''' <summary>
        ''' Mirrors the valid-rows refresh for the invalid-rows grid, using the same three rebind
        ''' conditions.
        ''' </summary>
        Public Sub RefreshGrids_StocktakeAssetAudit_InvalidImportTab(ByVal sender As Object, ByVal e As EventArgs)

            Dim f As ScreenConfig.Fields = _cfg.Fields
            Dim db As ScreenConfig.DataBinder = _cfg.DataBinder

            If f.StocktakeAssetAudit_InvalidImportGrid.IsInitialised = False Then f.StocktakeAssetAudit_InvalidImportGrid.Initialise()
            If _cfg.IsInitialised = False OrElse f.StocktakeAssetAudit_InvalidImportGrid.IsDirty OrElse ScreenConfig.StocktakeAssetAudit_InvalidImportGrid_DATA.IsValid = False Then
                db.Refresh_StocktakeAssetAudit_InvalidImportGrid()
                f.StocktakeAssetAudit_InvalidImportGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
            End If

        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by button name; only the edit button is handled and any
        ''' other name is ignored. The custom method's message is shown whether or not the method
        ''' reports success, and an exception is logged without being rethrown.
        ''' </summary>
        Public Sub StocktakeAssetAudit_InvalidImportGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            Dim f As ScreenConfig.Fields = _cfg.Fields

            Select Case buttonName

                Case "STOCKTAKEASSETAUDIT_INVALIDIMPORTGRID_EDITSTOCKTAKEASSETAUDITBUTTON"

                    Try

                        _cfg.CustomMethodResult = _cfg.CustomMethods.StocktakeAssetAudit_InvalidImportGrid_EditStocktakeAssetAuditButton_Click(sender, row)

                        If _cfg.CustomMethodResult.HasMessage = True Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If

                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try

            End Select

        End Sub

        ''' <summary>
        ''' A double-click acts as an edit button click when the button's current permission is
        ''' Update. It also does so when the permission is View and the button is neither a data
        ''' action nor modal. Any other permission makes the double-click do nothing. The checks
        ''' read the column definitions through the Fields type, not through the instance f.
        ''' </summary>
        Friend Sub StocktakeAssetAudit_InvalidImportGrid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim f As ScreenConfig.Fields = _cfg.Fields
            ' If Update permissions have been given to a role, then bypass the grid level 'DoubleClick' permission
            If (Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.EditStocktakeAssetAuditButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Update) OrElse _
               (Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.EditStocktakeAssetAuditButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View AndAlso _
                Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.EditStocktakeAssetAuditButton.IsDataAction = False AndAlso _
                Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.EditStocktakeAssetAuditButton.ControlPermissions.IsModal = False) Then
                Me.StocktakeAssetAudit_InvalidImportGrid_ButtonClick(sender, "STOCKTAKEASSETAUDIT_INVALIDIMPORTGRID_EDITSTOCKTAKEASSETAUDITBUTTON", row)
            End If
        End Sub

        ''' <summary>
        ''' Builds a State from the field flags, using ExactMatch against True or False. The
        ''' InvalidImport False match becomes HasNoStocktakeAssetAuditImport_InvalidImport, and the
        ''' ValidImport False match becomes HasNoStocktakeAssetAuditImport_ValidImport.
        ''' </summary>
        Protected Function GetState() As State

            Dim f As ScreenConfig.Fields = _cfg.Fields

            Dim noStocktakeAssetAuditImport As Boolean = GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(f.HasNoStocktakeAssetAuditImport, True)
            Dim hasStocktakeAuditAuditImport_InvalidImport_FALSE As Boolean = GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(f.HasStocktakeAssetAuditImport_InvalidImport, False)
            Dim hasStocktakeAuditAuditImport_ValidImport_FALSE As Boolean = GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(f.HasStocktakeAssetAuditImport_ValidImport, False)
            ' True when the valid-import flag exactly matches False or the invalid-import flag is
            ' set. For example, valid True with invalid True gives True, while valid True with
            ' invalid False gives False.
            Dim hasStocktakeAuditAuditImport_ValidImport_FALSE_OR_hasStocktakeAuditAuditImport_InvalidImport As Boolean = CBool(GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(f.HasStocktakeAssetAuditImport_ValidImport, False) OrElse f.HasStocktakeAssetAuditImport_InvalidImport)

            Return New State( _
                noStocktakeAssetAuditImport, _
                hasStocktakeAuditAuditImport_InvalidImport_FALSE, _
                hasStocktakeAuditAuditImport_ValidImport_FALSE, _
                hasStocktakeAuditAuditImport_ValidImport_FALSE_OR_hasStocktakeAuditAuditImport_InvalidImport _
            )

        End Function

        ''' <summary>
        ''' Recomputes CurrentState and reapplies state permissions in three phases: reset each
        ''' controlled tab and button, set NoAccess where the state rules out an action, then apply.
        ''' Because each control is reset before the rules run, only conditions that hold now set
        ''' NoAccess. Failures get the same abort-and-close handling as KeyDown.
        ''' </summary>
        Public Sub RefreshState()

            Dim f As ScreenConfig.Fields

            Try

                f = _cfg.Fields

                _currentState = Me.GetState

                ' Reset Permissions
                f.StocktakeAssetAudit_ValidImportTab.ControlPermissions.ResetState()
                f.StocktakeAssetAudit_InvalidImportTab.ControlPermissions.ResetState()
                If f.Tabs.SelectedTab = f.StocktakeAssetAudit_InvalidImportTab.Name Then
                    f.StocktakeAssetAudit_InvalidImportTab.ControlPermissions.ResetState()
                End If
                f.CommitImportButton.ControlPermissions.ResetState()
                f.CancelImportButton.ControlPermissions.ResetState()
                f.DiscardInvalidRowsButton.ControlPermissions.ResetState()
                f.ExportStocktakeAssetAudit_InvalidImportButton.ControlPermissions.ResetState()

                ' Business Logic

                If _currentState.HasNoStocktakeAssetAuditImport_InvalidImport Then
                    ' If the invalid-rows tab loses access while it is selected, the default tab
                    ' is selected instead, so the user is not left on it.
                    f.StocktakeAssetAudit_InvalidImportTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                    If f.Tabs.SelectedTab = f.StocktakeAssetAudit_InvalidImportTab.Name Then
                        f.Tabs.SelectDefaultTab()
                    End If
                End If

                ' Commit is blocked when there are no valid rows or when any invalid rows remain,
                ' so invalid rows must be discarded before committing.
                If _currentState.HasNoValidImportOrInvalidImport Then
                    f.CommitImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If

                If _currentState.HasNoStocktakeAssetAuditImport Then
                    f.CancelImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If

                ' Discarding invalid rows needs both invalid and valid rows to be present; either
                ' missing flag alone blocks the button.
                If _currentState.HasNoStocktakeAssetAuditImport_InvalidImport Then
                    f.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If

                If _currentState.HasNoStocktakeAssetAuditImport_ValidImport Then
                    f.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If

                If _currentState.HasNoStocktakeAssetAuditImport_InvalidImport Then
                    f.ExportStocktakeAssetAudit_InvalidImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If

                ' Apply Permissions
                f.CommitImportButton.ControlPermissions.ApplyPermissionType()
                f.CancelImportButton.ControlPermissions.ApplyPermissionType()
                f.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                f.ExportStocktakeAssetAudit_InvalidImportButton.ControlPermissions.ApplyPermissionType()

                f.StocktakeAssetAudit_ValidImportTab.ControlPermissions.ApplyPermissionType()
                f.StocktakeAssetAudit_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                If f.Tabs.SelectedTab = f.StocktakeAssetAudit_InvalidImportTab.Name Then
                    f.StocktakeAssetAudit_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                End If

                f = Nothing

            Catch sdEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
                Exit Sub
            Catch Ex As Exception
                _cfg.SetAbortAndClose(Ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose = True Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Shows row counts in the tab captions when the screen has a StocktakeID, reading the
        ''' counts from the screen cache item. For example, a valid count of 12 and an invalid count
        ''' of 3 give "Valid Rows (12)" and "Invalid Rows (3)". Without a StocktakeID, the plain
        ''' captions are set.
        ''' </summary>
        Friend Sub ApplyTabCount()

            Dim f As ScreenConfig.Fields = _cfg.Fields

            Dim Count As Integer?

            Count = f.StocktakeID

            If Count IsNot Nothing Then

                f.Tabs.SetCaption("StocktakeAssetAudit_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEASSETAUDITIMPORT_VALIDCOUNT, True) & ")")
                f.Tabs.SetCaption("StocktakeAssetAudit_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEASSETAUDITIMPORT_INVALIDCOUNT, True) & ")")

            Else

                f.Tabs.SetCaption("StocktakeAssetAudit_ValidImport", "Valid Rows")
                f.Tabs.SetCaption("StocktakeAssetAudit_InvalidImport", "Invalid Rows")

            End If

            f = Nothing

        End Sub

        ''' <summary>
        ''' Asks the user to confirm, then runs the delete-invalid data layer call for the
        ''' StocktakeID. Returns False, without refreshing, when the user declines, and False when
        ''' the call fails. A failure is logged only when it is not a validation error, and its user
        ''' message is shown either way. The screen is refreshed after every attempted call, and
        ''' exceptions are rethrown to the caller.
        ''' </summary>
        Friend Function StocktakeAssetAuditImport_DeleteInvalid() As Boolean

            Dim f As ScreenConfig.Fields
            Dim warningMessage As String
            Dim procSuccess As Boolean
            Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

            Try

                f = _cfg.Fields

                ' The {0} placeholder inserts two line breaks, leaving a blank line between the
                ' question and the explanation.
                warningMessage = String.Format("Are you sure you want to discard all invalid row(s)?{0}All discarded invalid rows will not be included in the final import. Alternatively you could cancel the import, correct the Excel file and try importing again.", ControlChars.NewLine & ControlChars.NewLine)

                If String.IsNullOrEmpty(warningMessage) = False Then
                    If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(warningMessage) <> Windows.Forms.DialogResult.Yes Then
                        Return False
                    End If
                End If

                procSuccess = True
                procResult = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAuditImport_DeleteInvalid.Execute(f.StocktakeID)
                If procResult.Success = False Then
                    procSuccess = False
                    If procResult.IsNotValidation = True Then MainForm.LogScreenProcResultError(procResult)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If

                ' Refresh Screen
                _cfg.Refresh()

                Return procSuccess

            Catch ex As Exception
                Throw
            End Try

        End Function

    End Class

End Namespace
