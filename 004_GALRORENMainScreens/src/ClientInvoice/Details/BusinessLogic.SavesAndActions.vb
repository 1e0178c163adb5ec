' Handles the client invoice detail screen's save, cancel and action buttons, along with grid
' focus-leave cleanup, status colouring, tab captions and file drag-drop setup. Each grid save
' handler checks the button's permission and asks the data binder to save its grid. It then turns
' the grid's error count into a message and either refreshes the whole screen through _cfg.Refresh
' or reloads only that grid. The invoice actions confirm with the user, run stored procedure calls
' through RENNONOR.DataLayer, recalculate totals with ClientInvoice_CalcTotals and refresh. All
' members share state through _cfg, whose Fields hold the controls and ClientInvoiceID and whose
' DataBinder does the loading and saving.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Utils
Imports GALROREN.Common.Helpers

Namespace ClientInvoice.Details

  Partial Public Class BusinessLogic

#Region " Grid Data Changes "

    ''' <summary>
    ''' Saves the main record. AndAlso means Main_PreSave runs only when the button is enabled, and
    ''' a False from it skips the save, the custom post-save step and the refresh.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim updateSuccess As Boolean = True
      Dim HasChanged As Boolean = True

      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then

        updateSuccess = _cfg.DataBinder.Main_Save()

        Try

          ' The custom post-save hook is passed the save result so it can react to a failed save;
          ' its result is kept on _cfg for the message check below.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, updateSuccess)

          ' Show the custom message to the user
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          ' An exception in the custom hook is logged and the handler returns at once, so the
          ' screen is not refreshed after it.
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try

        ' The screen is reloaded only when Main_Save reported success.
        If updateSuccess And HasChanged Then
          _cfg.Refresh()
        End If

      End If

    End Sub

    ''' <summary>
    ''' Saves edits in the queries grid. The Boolean returned by ClientInvoiceQueryGrid_Save
    ''' replaces HasChanged and decides between a full screen refresh and a grid-only reload.
    ''' </summary>
    Public Sub ClientInvoiceQuerySaveButton_Click(sender As Object, e As EventArgs)

      Dim updateSuccess As Boolean = True
      Dim HasChanged As Boolean = True
      ' The grid's partial-success flag is captured during the save block and acted on after the
      ' error message has been set.
      Dim IsPartialSuccess As Boolean = False

      With _cfg.Fields

        If .ClientInvoiceQuerySaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          If updateSuccess Then

            If HasChanged Then

              HasChanged = _cfg.DataBinder.ClientInvoiceQueryGrid_Save()

            End If

            ' When some rows saved and others failed, PostSave below recalculates the invoice
            ' totals and refreshes the screen.
            If .ClientInvoiceQueryGrid.IsPartialSuccess Then
              IsPartialSuccess = True
            End If

            ' The message is built from ErrorCount, e.g. an ErrorCount of 3 gives "3 record(s)
            ' could not be saved. ..."; setting it to Nothing when there are no errors leaves no
            ' stale text on the grid.
            If .ClientInvoiceQueryGrid.HasError Then
              .ClientInvoiceQueryGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ClientInvoiceQueryGrid.ErrorCount)
            Else
              .ClientInvoiceQueryGrid.SaveErrorMessage = Nothing
            End If

          End If

          If IsPartialSuccess Then
            _cfg.BusinessLogic.PostSave()
          End If


          ' A True save result reloads the whole screen; otherwise only this grid is reloaded and,
          ' if rows failed, the error message is shown. The message box is reached only on the
          ' grid-only path.
          If updateSuccess And HasChanged Then
            _cfg.Refresh()
          ElseIf updateSuccess Then
            _cfg.DataBinder.Refresh_ClientInvoiceQueryGrid()
            If .ClientInvoiceQueryGrid.HasError Then
              MessageBoxHelper.ShowOK(.ClientInvoiceQueryGrid.SaveErrorMessage)
            End If
          End If

        End If

      End With

    End Sub

    ''' <summary>
    ''' Same save flow as the queries grid, applied to the debit lines grid, but no PostSave step
    ''' runs on partial success.
    ''' </summary>
    Public Sub ClientInvoiceDebitLineSaveButton_Click(sender As Object, e As EventArgs)

      Dim updateSuccess As Boolean = True
      Dim HasChanged As Boolean = True

      With _cfg.Fields

        If .ClientInvoiceDebitLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          If updateSuccess Then

            If HasChanged Then

              HasChanged = _cfg.DataBinder.ClientInvoiceDebitLineGrid_Save()

            End If

            If .ClientInvoiceDebitLineGrid.IsPartialSuccess Then
            End If

            If .ClientInvoiceDebitLineGrid.HasError Then
              .ClientInvoiceDebitLineGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ClientInvoiceDebitLineGrid.ErrorCount)
            Else
              .ClientInvoiceDebitLineGrid.SaveErrorMessage = Nothing
            End If

          End If

          ' As with the queries grid, a True result from the grid save reloads everything, and a
          ' False result reloads only this grid and shows any error message.
          If updateSuccess And HasChanged Then
            _cfg.Refresh()
          ElseIf updateSuccess Then
            _cfg.DataBinder.Refresh_ClientInvoiceDebitLineGrid()
            If .ClientInvoiceDebitLineGrid.HasError Then
              MessageBoxHelper.ShowOK(.ClientInvoiceDebitLineGrid.SaveErrorMessage)
            End If
          End If

        End If

      End With

    End Sub

    ''' <summary>
    ''' Same save flow as the debit lines grid, applied to the credit lines grid.
    ''' </summary>
    Public Sub ClientInvoiceCreditLineSaveButton_Click(sender As Object, e As EventArgs)

      Dim updateSuccess As Boolean = True
      Dim HasChanged As Boolean = True

      With _cfg.Fields

        If .ClientInvoiceCreditLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          If updateSuccess Then

            If HasChanged Then

              HasChanged = _cfg.DataBinder.ClientInvoiceCreditLineGrid_Save()

            End If

            If .ClientInvoiceCreditLineGrid.IsPartialSuccess Then
            End If

            If .ClientInvoiceCreditLineGrid.HasError Then
              .ClientInvoiceCreditLineGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ClientInvoiceCreditLineGrid.ErrorCount)
            Else
              .ClientInvoiceCreditLineGrid.SaveErrorMessage = Nothing
            End If

          End If

          If updateSuccess And HasChanged Then
            _cfg.Refresh()
          ElseIf updateSuccess Then
            _cfg.DataBinder.Refresh_ClientInvoiceCreditLineGrid()
            If .ClientInvoiceCreditLineGrid.HasError Then
              MessageBoxHelper.ShowOK(.ClientInvoiceCreditLineGrid.SaveErrorMessage)
            End If
          End If

        End If

      End With

    End Sub

    ''' <summary>
    ''' Saves the files grid and the file upload list together. UpdateErrorList is cleared first, so
    ''' errors from an earlier save do not carry into this one.
    ''' </summary>
    Public Sub ClientInvoiceFileSaveButton_Click(sender As Object, e As EventArgs)

      Dim updateSuccess As Boolean = True
      Dim HasChanged As Boolean = True

      With _cfg.Fields

        If .ClientInvoiceFileSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          .UpdateErrorList.Clear()

          If updateSuccess Then

            If HasChanged Then

              HasChanged = _cfg.DataBinder.ClientInvoiceFileGrid_Save()

            End If

            If .ClientInvoiceFileGrid.IsPartialSuccess Then
            End If

            If .ClientInvoiceFileGrid.HasError Then
              .ClientInvoiceFileGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ClientInvoiceFileGrid.ErrorCount)
            Else
              .ClientInvoiceFileGrid.SaveErrorMessage = Nothing
            End If

          End If

          ' Save both grid and file upload control, even if grid has not changed.
          _cfg.DataBinder.SaveFile(If(updateSuccess, HasChanged, False))

          ' SaveFile has just been passed the grid save result (False when updateSuccess is
          ' False); the refresh choice here follows the same rule as the other grids.
          If updateSuccess And HasChanged Then
            _cfg.Refresh()
          ElseIf updateSuccess Then
            _cfg.DataBinder.Refresh_ClientInvoiceFileGrid()
            If .ClientInvoiceFileGrid.HasError Then
              MessageBoxHelper.ShowOK(.ClientInvoiceFileGrid.SaveErrorMessage)
            End If
          End If

          ' Unbound entries in the file list box are dropped after every save attempt on an
          ' enabled button, whether or not the save succeeded.
          ClearUnboundList()

        End If

      End With

    End Sub

    ''' <summary>
    ''' For a new invoice with no ClientInvoiceID, the dirty flag is cleared and permissions are set
    ''' for a cancel before the screen is closed. For an existing invoice, all four grids' counts
    ''' are reset and the screen data is reloaded.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        If Not .ClientInvoiceID.HasValue Then

          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.CancelChanges, Nothing)

          MainForm.CloseScreen(_cfg)

        Else

          .ClientInvoiceQueryGrid.ResetCounts()
          .ClientInvoiceDebitLineGrid.ResetCounts()
          .ClientInvoiceCreditLineGrid.ResetCounts()
          .ClientInvoiceFileGrid.ResetCounts()

          _cfg.Refresh()

        End If

      End With

      ' Runs on both paths, so unbound files waiting in the list box are discarded on cancel as
      ' well.
      ClearUnboundList()

    End Sub

    Friend Sub ClientInvoiceQueryGrid_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields

        ' An invalid new row is removed when focus leaves the grid. AndAlso means IsNewRow is only
        ' read after the null check, and the row is only validated when it is the new row.
        If (.ClientInvoiceQueryGrid.CurrentRow(False) IsNot Nothing AndAlso .ClientInvoiceQueryGrid.CurrentRow(False).IsNewRow) AndAlso Not Me.ClientInvoiceQueryGrid_RowIsValid(.ClientInvoiceQueryGrid.CurrentRow(False)) Then
          .ClientInvoiceQueryGrid.DeleteCurrentRow()
        End If

      End With

    End Sub

    ''' <summary>
    ''' Same rule as the queries grid's Leave handler: an invalid new row is deleted when focus
    ''' leaves the debit lines grid.
    ''' </summary>
    Friend Sub ClientInvoiceDebitLineGrid_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields

        If (.ClientInvoiceDebitLineGrid.CurrentRow(False) IsNot Nothing AndAlso .ClientInvoiceDebitLineGrid.CurrentRow(False).IsNewRow) AndAlso Not Me.ClientInvoiceDebitLineGrid_RowIsValid(.ClientInvoiceDebitLineGrid.CurrentRow(False)) Then
          .ClientInvoiceDebitLineGrid.DeleteCurrentRow()
        End If

      End With

    End Sub

    ''' <summary>
    ''' Same new-row rule, applied when focus leaves the credit lines grid.
    ''' </summary>
    Friend Sub ClientInvoiceCreditLineGrid_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields

        If (.ClientInvoiceCreditLineGrid.CurrentRow(False) IsNot Nothing AndAlso .ClientInvoiceCreditLineGrid.CurrentRow(False).IsNewRow) AndAlso Not Me.ClientInvoiceCreditLineGrid_RowIsValid(.ClientInvoiceCreditLineGrid.CurrentRow(False)) Then
          .ClientInvoiceCreditLineGrid.DeleteCurrentRow()
        End If

      End With

    End Sub

    ''' <summary>
    ''' Same new-row rule, applied when focus leaves the files grid.
    ''' </summary>
    Friend Sub ClientInvoiceFileGrid_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields

        If (.ClientInvoiceFileGrid.CurrentRow(False) IsNot Nothing AndAlso .ClientInvoiceFileGrid.CurrentRow(False).IsNewRow) AndAlso Not Me.ClientInvoiceFileGrid_RowIsValid(.ClientInvoiceFileGrid.CurrentRow(False)) Then
          .ClientInvoiceFileGrid.DeleteCurrentRow()
        End If

      End With

    End Sub

#End Region 'Grid Data Changes

#Region "TrafficLight"

    ''' <summary>
    ''' Colours the invoice status text box from TrafficLightID. The colours are first reset to an
    ''' empty fore colour and the background from TrafficLightBGColour(12), so a record with no
    ''' TrafficLightID does not keep the previous record's colours.
    ''' </summary>
    Friend Sub ApplyTrafficLight()

      With _cfg.Fields

        .InvoiceStatusNameTextBox.ForeColor = Nothing

        .InvoiceStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

        If .TrafficLightID.HasValue Then

          .InvoiceStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)

          .InvoiceStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)

        End If

        ' Called after both colours are assigned, so it acts on the new ReadOnlyBackColor.
        .InvoiceStatusNameTextBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

#End Region 'TrafficLight

#Region " Tab Count "

    ''' <summary>
    ''' When an invoice is loaded, tab captions show record counts read from the cached screen data,
    ''' e.g. a query count of 4 gives "Queries (4)". A new invoice with no ClientInvoiceID gets
    ''' plain captions. The first SetCaption argument is the tab key, so the keys in both branches
    ''' must stay the same for a caption to be reset.
    ''' </summary>
    Friend Sub ApplyTabCount()

      With _cfg.Fields

        If .ClientInvoiceID.HasValue Then


          .Tabs.SetCaption("ClientInvoiceSummaryLine", "Invoice Lines (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICESUMMARYLINECOUNT, True) & ")")

          .Tabs.SetCaption("ClientInvoiceQuery", "Queries (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEQUERYCOUNT, True) & ")")

          .Tabs.SetCaption("ClientInvoiceDebitLine", "Debit Lines (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEDEBITLINECOUNT, True) & ")")

          .Tabs.SetCaption("ClientInvoiceCreditLine", "Credit Lines (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICECREDITLINECOUNT, True) & ")")

          .Tabs.SetCaption("ClientInvoiceFile", "Files (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEFILECOUNT, True) & ")")

          .Tabs.SetCaption("ClientInvoiceEmail", "Warning Emails (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEEMAILCOUNT, True) & ")")

          .Tabs.SetCaption("ClientInvoiceNominalBreakdown", "Nominal Breakdown (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICENOMINALBREAKDOWNCOUNT, True) & ")")

          .Tabs.SetCaption("ClientInvoiceJournal", "Journal (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEJOURNALCOUNT, True) & ")")

        Else

          .Tabs.SetCaption("ClientInvoiceSummaryLine", "Invoice Lines")

          .Tabs.SetCaption("ClientInvoiceQuery", "Queries")

          .Tabs.SetCaption("ClientInvoiceDebitLine", "Debit Lines")

          .Tabs.SetCaption("ClientInvoiceCreditLine", "Credit Lines")

          .Tabs.SetCaption("ClientInvoiceFile", "Files")

          .Tabs.SetCaption("ClientInvoiceEmail", "Warning Emails")

          .Tabs.SetCaption("ClientInvoiceNominalBreakdown", "Nominal Breakdown")

          .Tabs.SetCaption("ClientInvoiceJournal", "Journal")

        End If

      End With

    End Sub

#End Region 'Tab Count

#Region " Drag Drop "

    ''' <summary>
    ''' Clears unbound entries from the file list box with WFSV.IsSuppressEvents raised around the
    ''' call, then lowers the flag again.
    ''' </summary>
    Private Sub ClearUnboundList()
      WFSV.IsSuppressEvents = True
      _cfg.Fields.FileListBox.ClearUnbound()
      WFSV.IsSuppressEvents = False
    End Sub

    ''' <summary>
    ''' Attaches a fresh ListBoxDragDropHelper to the file list box. Any earlier helper has its
    ''' handlers removed first, so repeated calls do not leave two helpers attached to the same list
    ''' box. The list box is then set to accept drops and multi-select, and emptied of unbound
    ''' entries.
    ''' </summary>
    Public Sub InitialiseDragDrop()

      With _cfg.Fields

        If .DragDropHelper IsNot Nothing Then
          .DragDropHelper.RemoveHandlers()
          .DragDropHelper = Nothing
        End If

        .DragDropHelper = New ListBoxDragDropHelper(.FileListBox)

        .FileListBox.AllowDrop = True
        .FileListBox.SelectionMode = SelectionMode.MultiExtended

        .FileListBox.ClearUnbound()

      End With

    End Sub

#End Region 'Drag Drop

    ''' <summary>
    ''' Cancels the statement after a Yes/No confirmation; answering No returns False with nothing
    ''' changed. Totals are recalculated even when the cancel call fails, and the screen is
    ''' refreshed in every case past the prompt. Returns True only when both calls succeed.
    ''' </summary>
    Friend Function ClientInvoice_Cancel() As Boolean

      With _cfg.Fields

        Dim SuccessfulTransaction As Boolean = True
        Dim UserMessage As String

        UserMessage = "Are you sure you want to Cancel this Statement?"
        If Not String.IsNullOrEmpty(UserMessage) Then
          If MessageBoxHelper.ShowYesNo(UserMessage) = DialogResult.No Then
            Return False
          End If
        End If

        Dim PR As ProcResult

        PR = RENNONOR.DataLayer.ClientInvoice_StatementCancelled.Execute(.ClientInvoiceID)
        If Not PR.Success Then
          SuccessfulTransaction = False
          ' Only non-validation failures are logged; every failure shows its user message.
          If PR.IsNotValidation Then
            MainForm.LogScreenProcResultError(PR)
          End If
          MessageBoxHelper.ShowOK(PR.UserErrorMessage())
        End If

        PR = RENNONOR.DataLayer.ClientInvoice_CalcTotals.Execute(.ClientInvoiceID, Nothing, Nothing, Nothing, Nothing, Nothing)
        If Not PR.Success Then
          SuccessfulTransaction = False
          If PR.IsNotValidation Then
            MainForm.LogScreenProcResultError(PR)
          End If
          MessageBoxHelper.ShowOK(PR.UserErrorMessage())
        End If

        _cfg.Refresh()

        Return SuccessfulTransaction

      End With

    End Function

    ''' <summary>
    ''' Unlike cancel, a failed confirm refreshes and returns False at once, so totals are
    ''' recalculated only after a successful confirm.
    ''' </summary>
    Friend Function ClientInvoice_Confirmed() As Boolean

      With _cfg.Fields

        Dim SuccessfulTransaction As Boolean = True
        Dim UserMessage As String

        UserMessage = "Are you sure you want to make this Statement available for Client Approval?"
        If Not String.IsNullOrEmpty(UserMessage) Then
          If MessageBoxHelper.ShowYesNo(UserMessage) = DialogResult.No Then
            Return False
          End If
        End If

        Dim PR As ProcResult

        PR = RENNONOR.DataLayer.ClientInvoice_StatementConfirmed.Execute(.ClientInvoiceID)
        If Not PR.Success Then
          SuccessfulTransaction = False
          If PR.IsNotValidation Then
            MainForm.LogScreenProcResultError(PR)
          End If
          MessageBoxHelper.ShowOK(PR.UserErrorMessage())
          _cfg.Refresh()
          Return False
        End If

        PR = RENNONOR.DataLayer.ClientInvoice_CalcTotals.Execute(.ClientInvoiceID, Nothing, Nothing, Nothing, Nothing, Nothing)
        If Not PR.Success Then
          SuccessfulTransaction = False
          If PR.IsNotValidation Then
            MainForm.LogScreenProcResultError(PR)
          End If
          MessageBoxHelper.ShowOK(PR.UserErrorMessage())
        End If

        _cfg.Refresh()

        Return SuccessfulTransaction

      End With

    End Function

    ''' <summary>
    ''' Refreshes client prices for the invoice's lines, then recalculates totals whether or not the
    ''' price refresh succeeded. Returns True only if both calls succeed.
    ''' </summary>
    Friend Function ClientInvoice_PriceRefresh() As Boolean

      With _cfg.Fields

        Dim SuccessfulTransaction As Boolean = True
        Dim UserMessage As String

        UserMessage = "Are you sure you want to Refresh Price(s)?"
        If Not String.IsNullOrEmpty(UserMessage) Then
          If MessageBoxHelper.ShowYesNo(UserMessage) = DialogResult.No Then
            Return False
          End If
        End If

        Dim PR As ProcResult

        PR = RENNONOR.DataLayer.ClientInvoiceLine_ClientPriceRefresh.Execute(.ClientInvoiceID, Nothing, Nothing, Nothing)
        If Not PR.Success Then
          SuccessfulTransaction = False
          If PR.IsNotValidation Then
            MainForm.LogScreenProcResultError(PR)
          End If
          MessageBoxHelper.ShowOK(PR.UserErrorMessage())
        End If

        PR = RENNONOR.DataLayer.ClientInvoice_CalcTotals.Execute(.ClientInvoiceID, Nothing, Nothing, Nothing, Nothing, Nothing)
        If Not PR.Success Then
          SuccessfulTransaction = False
          If PR.IsNotValidation Then
            MainForm.LogScreenProcResultError(PR)
          End If
          MessageBoxHelper.ShowOK(PR.UserErrorMessage())
        End If

        _cfg.Refresh()

        Return SuccessfulTransaction

      End With

    End Function

    ''' <summary>
    ''' Recalculates invoice totals and reloads the screen; the queries save handler calls it after
    ''' a partial save. Returns False when the calculation fails, after the user has been shown the
    ''' message.
    ''' </summary>
    Friend Function PostSave() As Boolean

      With _cfg.Fields

        Dim PR As ProcResult

        Dim SuccessfulTransaction As Boolean = True

        PR = RENNONOR.DataLayer.ClientInvoice_CalcTotals.Execute(.ClientInvoiceID, Nothing, Nothing, Nothing, Nothing, Nothing)
        If Not PR.Success Then
          SuccessfulTransaction = False
          If PR.IsNotValidation Then
            MainForm.LogScreenProcResultError(PR)
          End If
          MessageBoxHelper.ShowOK(PR.UserErrorMessage())
        End If

        _cfg.Refresh()

        Return SuccessfulTransaction

      End With

    End Function

  End Class

End Namespace
