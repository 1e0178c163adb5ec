' Drives the details screen for reviewing a foreign asset action import, where the imported rows
' are split into a valid tab and an invalid tab. Buttons and grid events arrive through public
' handlers, and the navigation handlers run a custom pre-navigation hook through
' _cfg.CustomMethods before opening the next screen. RefreshState builds a State snapshot from the
' Fields flags, resets each button and tab permission, hides those that do not apply and then
' applies them, so that reset, decide, apply order must be kept. Errors in the refresh and key
' paths mark the configuration for abort and close, and the Finally blocks turn that mark into a
' critical screen error.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Reports.Repositories
Imports GALROREN.Common.DataObjects
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Reports.ForeignAssetAction_InvalidImport.Excel

Namespace ForeignAssetActionImport.Details
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced on each RefreshState call; stays Nothing until the first one runs.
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
    ''' Any tab switch triggers a full configuration refresh rather than refreshing only the tab
    ''' that became visible.
    ''' </summary>
    Friend Sub TabChanged(sender As System.Object, e As System.EventArgs)
        _cfg.Refresh()
    End Sub

#Region " General "
    Public Sub COMMITIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)
        Dim fields As Fields = _cfg.Fields

        ' A failing hook or one that throws stops navigation, so the decision screen only opens
        ' after the hook reports success.
        Try
            ' Allow custom logic that should reside at the top of the method.
            _cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)

            If Not _cfg.CustomMethodResult.Success Then
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Exit Sub
            End If
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Exit Sub
        End Try

        ' The consignment client ID, not fields.ClientID, is what the spawned decision screen
        ' receives as its ClientID.
        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_ForeignAssetDecisionInProgress.Details.Configuration), New Screens.SalesOrderLine_ForeignAssetDecisionInProgress.Details.SpawnParameters() With {.ClientID = _cfg.Fields.ConsignmentClientID})
    End Sub

    Public Sub CANCELIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)
        Dim fields As Fields = _cfg.Fields

        ' Same hook pattern as the commit button: an unsuccessful result shows its message, if it
        ' has one, and cancels navigation.
        Try
            ' Allow custom logic that should reside at the top of the method.
            _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)

            If Not _cfg.CustomMethodResult.Success Then
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Exit Sub
            End If
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Exit Sub
        End Try

        ' Returns to the pending summary list with default spawn parameters, so no client filter
        ' is passed along.
        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_ForeignAssetPendingSummary.List.Configuration), New Screens.SalesOrderLine_ForeignAssetPendingSummary.List.SpawnParameters())
    End Sub
    Public Sub DiscardInvalidRowsButton_Click(sender As System.Object, e As System.EventArgs)
        Dim fields As Fields = _cfg.Fields

        ' Goes through _cfg.BusinessLogic rather than Me, so the confirmation prompt and the
        ' refresh that follows run on whatever instance the configuration holds.
        _cfg.BusinessLogic.ForeignAssetActionImport_DeleteInvalid()
    End Sub

    Public Sub ExportForeignAssetActionImportButton_Click(sender As System.Object, e As System.EventArgs)
        Dim fields As Fields = _cfg.Fields

        Try
            ' The title joins the client name with SysDate in long form, for example "Invalid
            ' Foreign Asset Actions Report - <client> - 05 March 2024", and the report is scoped
            ' by the consignment client ID.
            Dim rh As New ReportHelper(New Common.Reports.ForeignAssetAction_InvalidImport.Excel.Report(String.Format("Invalid Foreign Asset Actions Report - {0} - {1:dd MMMM yyyy}", fields.ClientName, SysDate), fields.ConsignmentClientID))

            ' A False result means the workbook was not opened, and the helper's own error text is
            ' shown in its place.
            If Not rh.OpenAsExcel() Then
                MessageBoxHelper.ShowOK(rh.ErrorMessage)
            End If
        Catch ex As CacheItemException
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(ex.Message)
        End Try
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)
        Try
            Dim fields As Fields = _cfg.Fields

            ' F11 and Alt+C both leave before any other handling, and no other keys are acted on
            ' here.
            If e.KeyCode = Keys.F11 Then
                Exit Sub
            End If

            If e.Alt And e.KeyCode = Keys.C Then
                Exit Sub
            End If
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' This runs on every exit, so an abort flag already set on the configuration also
            ' raises the critical error, not only one set by the catches above.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#Region " Grids "
    ''' <summary>
    ''' The grid is initialised lazily on first use; its data is reloaded only when the screen is
    ''' not yet initialised, the grid is dirty, or the cached grid data is no longer valid.
    ''' </summary>
    Public Sub RefreshGrids_ForeignAssetAction_ValidImportTab(sender As Object, e As EventArgs)
        If _cfg.Fields.ForeignAssetAction_ValidImportGrid.IsInitialised = False Then
            _cfg.Fields.ForeignAssetAction_ValidImportGrid.Initialise()
        End If

        If _cfg.IsInitialised = False OrElse _cfg.Fields.ForeignAssetAction_ValidImportGrid.IsDirty OrElse Not ForeignAssetAction_ValidImportGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_ForeignAssetAction_ValidImportGrid()
            ' Once fresh data is bound, the grid's dependency permission is put back to Normal.
            _cfg.Fields.ForeignAssetAction_ValidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Normal
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the valid-tab refresh, but works on the invalid-import grid and its data.
    ''' </summary>
    Public Sub RefreshGrids_ForeignAssetAction_InvalidImportTab(sender As Object, e As EventArgs)
        If _cfg.Fields.ForeignAssetAction_InvalidImportGrid.IsInitialised = False Then
            _cfg.Fields.ForeignAssetAction_InvalidImportGrid.Initialise()
        End If

        If _cfg.IsInitialised = False OrElse _cfg.Fields.ForeignAssetAction_InvalidImportGrid.IsDirty OrElse Not ForeignAssetAction_InvalidImportGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_ForeignAssetAction_InvalidImportGrid()
            _cfg.Fields.ForeignAssetAction_InvalidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Normal
        End If
    End Sub
    Public Sub ForeignAssetAction_InvalidImportGrid_ButtonClick(sender As System.Object, buttonName As String, row As GridRow)
        Dim fields As Fields = _cfg.Fields

        ' Only the edit button is handled; any other button name falls through the Select and does
        ' nothing.
        Select Case buttonName
            Case "FOREIGNASSETACTION_INVALIDIMPORTGRID_EDITFOREIGNASSETACTIONBUTTON"
                Try
                    ' Allow custom logic that should reside at the top of the method.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ForeignAssetAction_InvalidImportGrid_EditForeignAssetActionButton_Click(sender, row)

                    ' Unlike the navigation buttons, the hook's message is shown whether or not it
                    ' reported success.
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try
        End Select
    End Sub
    Friend Sub ForeignAssetAction_InvalidImportGrid_RowDoubleClick(sender As Object, row As GridRow)
        Dim fields As Fields = _cfg.Fields

        ' A double-click acts as the edit button only when that button is fully Normal, or when it
        ' is EnabledDisabled and is neither a data action nor modal.
        If Fields.ForeignAssetAction_InvalidImportGrid_Columns.EditForeignAssetActionButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal OrElse (Fields.ForeignAssetAction_InvalidImportGrid_Columns.EditForeignAssetActionButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledDisabled AndAlso Fields.ForeignAssetAction_InvalidImportGrid_Columns.EditForeignAssetActionButton.IsDataAction = False AndAlso Fields.ForeignAssetAction_InvalidImportGrid_Columns.EditForeignAssetActionButton.ControlPermissions.IsModal = False) Then
            ForeignAssetAction_InvalidImportGrid_ButtonClick(sender, "FOREIGNASSETACTION_INVALIDIMPORTGRID_EDITFOREIGNASSETACTIONBUTTON", row)
        End If
    End Sub
#End Region
#End Region


#Region "Refresh methods"
    Protected Function GetState() As State
        Dim fields As Fields = _cfg.Fields
        ' Each flag is tested with ExactMatch against a fixed Boolean, so a "no" flag is set only
        ' when the field matches exactly.
        Dim hasNoForeignAssetActionImport As Boolean = GeneralHelpers.ExactMatch(fields.HasNoForeignAssetActionImport, True)
        Dim hasNoForeignAssetActionImport_InvalidImport As Boolean = GeneralHelpers.ExactMatch(fields.HasForeignAssetActionImport_InvalidImport, False)
        Dim hasNoForeignAssetActionImport_ValidImport As Boolean = GeneralHelpers.ExactMatch(fields.HasForeignAssetActionImport_ValidImport, False)
        ' Despite its name, this flag is True when there are no valid rows or when invalid rows
        ' exist. For example, valid=True and invalid=True gives True, so Commit is hidden;
        ' valid=True and invalid=False gives False, so Commit is shown.
        Dim HasNoValidImportOrInvalidImport As Boolean = If(Not GeneralHelpers.ExactMatch(fields.HasForeignAssetActionImport_ValidImport, False), fields.HasForeignAssetActionImport_InvalidImport, True)

        Return New State(hasNoForeignAssetActionImport, hasNoForeignAssetActionImport_InvalidImport, hasNoForeignAssetActionImport_ValidImport, HasNoValidImportOrInvalidImport)
    End Function
    Public Sub RefreshState()
        Try
            Dim fields As Fields = _cfg.Fields

            ' The snapshot is taken before any permission is touched, so every decision below uses
            ' one consistent set of flags.
            _currentState = GetState()

            'always reset state first
            fields.ForeignAssetAction_ValidImportTab.ControlPermissions.ResetState()
            fields.ForeignAssetAction_InvalidImportTab.ControlPermissions.ResetState()
            If fields.Tabs.SelectedTab = fields.ForeignAssetAction_InvalidImportTab.Name Then
                fields.ForeignAssetAction_InvalidImportTab.ControlPermissions.ResetState()
            End If

            ' Each button is reset before the hide rules run, which keeps a Hidden state from an
            ' earlier refresh from sticking once its condition clears.
            fields.CommitImportButton.ControlPermissions.ResetState()
            fields.CancelImportButton.ControlPermissions.ResetState()
            fields.DiscardInvalidRowsButton.ControlPermissions.ResetState()
            fields.ExportForeignAssetActionImportButton.ControlPermissions.ResetState()

            If _currentState.HasNoForeignAssetActionImport_InvalidImport Then
                fields.ForeignAssetAction_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                ' A tab that is being hidden cannot stay selected, so the default tab is chosen in
                ' its place.
                If fields.Tabs.SelectedTab = fields.ForeignAssetAction_InvalidImportTab.Name Then
                    fields.Tabs.SelectDefaultTab()
                End If
            End If

            If _currentState.HasNoValidImportOrInvalidImport Then
                fields.CommitImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
            End If

            If _currentState.HasNoForeignAssetActionImport Then
                fields.CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
            End If

            ' Discard stays visible only when both invalid and valid rows exist; either kind being
            ' absent hides it.
            If _currentState.HasNoForeignAssetActionImport_InvalidImport = True Then
                fields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
            End If

            If _currentState.HasNoForeignAssetActionImport_ValidImport = True Then
                fields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
            End If

            If _currentState.HasNoForeignAssetActionImport_InvalidImport = True Then
                fields.ExportForeignAssetActionImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
            End If

            'then apply the permision types for all controls on the screen
            fields.CommitImportButton.ControlPermissions.ApplyPermissionType()
            fields.CancelImportButton.ControlPermissions.ApplyPermissionType()
            fields.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
            fields.ExportForeignAssetActionImportButton.ControlPermissions.ApplyPermissionType()

            fields.ForeignAssetAction_ValidImportTab.ControlPermissions.ApplyPermissionType()
            fields.ForeignAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()
            If fields.Tabs.SelectedTab = fields.ForeignAssetAction_InvalidImportTab.Name Then
                fields.ForeignAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()
            End If

        Catch exScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(exScreenDataException, exScreenDataException.Message, exScreenDataException.ParameterText, exScreenDataException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Friend Sub ApplyTabCount()
        Dim fields As Fields = _cfg.Fields
        ' Counts are shown only when a ClientID is present; otherwise the captions fall back to
        ' plain text without numbers.
        If fields.ClientID IsNot Nothing Then
            ' The numbers come from the cached client import-count item, with the valid and
            ' invalid counts read from separate fields.
            fields.Tabs.SetCaption("ForeignAssetAction_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Client_ImportCount.Fields.FOREIGNASSETACTIONIMPORT_VALIDCOUNT, True) & ")")
            fields.Tabs.SetCaption("ForeignAssetAction_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Client_ImportCount.Fields.FOREIGNASSETACTIONIMPORT_INVALIDCOUNT, True) & ")")
        Else
            fields.Tabs.SetCaption("ForeignAssetAction_ValidImport", "Valid Rows")
            fields.Tabs.SetCaption("ForeignAssetAction_InvalidImport", "Invalid Rows")
        End If
    End Sub

    Friend Function ForeignAssetActionImport_DeleteInvalid() As Boolean
        Dim fields As Fields = _cfg.Fields
        Dim confirmText As String

        confirmText = $"Are you sure you want to discard all invalid row(s)?{ControlChars.NewLine}{ControlChars.NewLine}All discarded invalid rows will not be included in the final import. Alternatively you could cancel the import, correct the Excel file and try importing again."

        ' Answering No returns False without calling the data layer. Because confirmText is always
        ' set, the empty-text check never skips the prompt.
        If Not String.IsNullOrEmpty(confirmText) AndAlso MessageBoxHelper.ShowYesNo(confirmText) = DialogResult.No Then
            Return False
        Else
            Dim result As ProcResult
            Dim success As Boolean = True

            ' Deletes every invalid import row for the consignment client in one call.
            result = GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetActionImport_DeleteInvalid.Execute(fields.ConsignmentClientID)

            If Not result.Success Then
                success = False

                ' Validation failures are only shown to the user; other failures are also logged
                ' before the message is displayed.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If

                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If

            ' The refresh runs after both success and failure, so the grid is rebuilt even when
            ' the delete failed.
            _cfg.Refresh() ' Needed to clean up the dangling grid row

            Return success
        End If
    End Function

#End Region

End Class
End Namespace
