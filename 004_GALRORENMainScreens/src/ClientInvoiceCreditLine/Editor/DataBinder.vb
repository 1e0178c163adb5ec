' Moves one client invoice credit line between the data layer and the editor's controls. On the
' first load, RefreshControls resets the fields, takes the line ID from the spawn parameters,
' fetches the row through LoadScreenData and fills each control. When the line is new, it falls
' back to the parent invoice and the chosen line type. Main_PreSave checks the price and quantity
' against their minimums before Main_Save writes every field back in one call. IsDirty is cleared
' after each load and each successful save, and Configuration.Refresh reloads the controls when it
' is set.
Option Explicit On

Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace ClientInvoiceCreditLine.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set False by the constructor, by RefreshControls and by a successful Main_Save; no code in
    ''' this class sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' With a line ID, loads that single row into SCREENDATA.CacheItem. It throws
    ''' ScreenDataException if the fetch fails or returns other than exactly one row, and the second
    ''' flag differs between those two cases. Without an ID the cached row is cleared.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .ClientInvoiceCreditLineID.HasValue Then

          Dim cacheItemClientInvoiceCreditLine As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.ClientInvoiceCreditLine.Get(.ClientInvoiceCreditLineID)
          If Not cacheItemClientInvoiceCreditLine.Success Then Throw New ScreenDataException(cacheItemClientInvoiceCreditLine, False, False)
          If Not cacheItemClientInvoiceCreditLine.IsSingleRow Then Throw New ScreenDataException(cacheItemClientInvoiceCreditLine, True, False)

          SCREENDATA.CacheItem = cacheItemClientInvoiceCreditLine
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields
        ' Control change events stay suppressed for the whole load; the Catch below turns them
        ' back on before rethrowing, so a failed load does not leave events off.
        WFSV.IsSuppressEvents = True
        Try

        ' On the first load every field is cleared before the spawn parameters are read, so values
        ' from an earlier use of this binder do not carry over.
        If Not _cfg.IsInitialised Then

          .ClientInvoiceCreditLineID = Nothing

          .ClientInvoiceID = Nothing

          .IsFutureVersion = False

          .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue = Nothing

          .DescriptionTextBox.Value = Nothing

          .ItemPriceTextBox.Value = Nothing

          .ItemQtyTextBox.Value = Nothing

          .NCRRefTextBox.Value = Nothing

          .IsManual = False

          .IsNCRRefReq = False

          .RelatedClientInvoiceSummaryLineIDComboBox.SelectedValue = Nothing

          '  If  Loading from Summary Screen
          .ClientInvoiceCreditLineID = _cfg.SpawnParameters.ClientInvoiceCreditLineID
        End If

        LoadScreenData()

        ' Early exit if the screen is already flagged to abort; events are re-enabled by hand
        ' because this path skips the end of the Try.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        ' From here on, each value is read from the cached row when a line ID exists; otherwise
        ' the branches for a new line supply the defaults.
        If .ClientInvoiceCreditLineID.HasValue Then

          .ClientInvoiceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.CLIENTINVOICEID, True)

        End If

        '  If Not Loading from Summary Screen
        If Not .ClientInvoiceCreditLineID.HasValue AndAlso Not _cfg.IsInitialised Then

          ' Only on the first load of a new line does the parent invoice come from the spawn
          ' parameters; on later refreshes the value already in Fields is kept.
          .ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .IsFutureVersion = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.ISFUTUREVERSION, True)

        End If

        If Not .ClientInvoiceCreditLineID.HasValue AndAlso Not _cfg.IsInitialised Then

          ' A new line is marked as a future version.
          .IsFutureVersion = True

        End If

        SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM = APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.Get(Nothing, True, False)
        If Not SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM, False, False)
        .DebitCreditInvoiceLineTypeIDComboBox.Initialize(SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.DebitCreditInvoiceLineType_SimpleList.Fields.DEBITCREDITINVOICELINETYPEID, GALROREN.Common.DAL.Silos.DebitCreditInvoiceLineType_SimpleList.Fields.LINETYPENAME)

        If .ClientInvoiceCreditLineID.HasValue Then

          .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.DEBITCREDITINVOICELINETYPEID, True)

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .DescriptionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.DESCRIPTION, True)

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.ITEMPRICE, True)

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.ITEMQTY, True)

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .NCRRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.NCRREF, True)

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .IsManual = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.ISMANUAL, True)

        End If

        ' A new line takes its manual flag from the parent invoice's row; with no invoice ID it
        ' keeps the False set on first load.
        If Not .ClientInvoiceCreditLineID.HasValue Then

          If .ClientInvoiceID.HasValue Then

            .IsManual = APSV.DataLayer.ClientInvoice.Get(.ClientInvoiceID).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.ISMANUAL, True)

          End If

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .IsNCRRefReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.ISNCRREFREQ, True)

        End If

        If Not .ClientInvoiceCreditLineID.HasValue Then

          ' For a new line, whether an NCR reference is required comes from the selected line
          ' type. Example: a new line spawned for invoice 12 has its combo cleared on first load,
          ' so IsNCRRefReq stays False and the label shows no asterisk until a refresh runs with a
          ' type selected.
          If .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue.HasValue Then

            .IsNCRRefReq = APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.Get(.DebitCreditInvoiceLineTypeIDComboBox.SelectedValue, False, False).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DebitCreditInvoiceLineType_SimpleList.Fields.ISNCRREFREQ, True)

          End If

        End If

        ' The asterisk marks the NCR reference as required.
        If .IsNCRRefReq Then

          .NCRRefTextBox_Label.Caption = "NCR Ref No: *"

        Else

          .NCRRefTextBox_Label.Caption = "NCR Ref No: "

        End If

        ' With an invoice, the related summary line list is filtered to that invoice and the combo
        ' enabled; with none, the combo is made read-only and its list is not reloaded.
        If .ClientInvoiceID.HasValue Then

          .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.Get(.ClientInvoiceID)
          If Not SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM, False, False)
          .RelatedClientInvoiceSummaryLineIDComboBox.Initialize(SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_SimpleList.Fields.CLIENTINVOICESUMMARYLINEID, GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_SimpleList.Fields.CLIENTINVOICESUMMARYLINETEXT)

        Else

          .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        End If

        If .ClientInvoiceCreditLineID.HasValue Then

          .RelatedClientInvoiceSummaryLineIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoiceCreditLine.Fields.RELATEDCLIENTINVOICESUMMARYLINEID, True)

        End If

        WFSV.IsSuppressEvents = False
        ' Cleared only after a complete load, so the freshly loaded values count as unchanged.
        IsDirty = False
        Catch
          WFSV.IsSuppressEvents = False
          Throw
        End Try

      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Collects a message for each value below its control's MinValue, skipping empty values. It
    ''' shows them together in one box and returns True only when there are none. Example: if the
    ''' quantity box's MinValue were 1 and it held 0, only the quantity message is shown and False
    ''' is returned.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields
        Dim Messages As New List(Of String)

        If .ItemPriceTextBox.Value IsNot Nothing AndAlso .ItemPriceTextBox.Value < .ItemPriceTextBox.MinValue Then Messages.Add(String.Format("* Item Credit is less than the minimum value ({0})", .ItemPriceTextBox.MinValue))
        If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then Messages.Add(String.Format("* Item Qty is less than the minimum value ({0})", .ItemQtyTextBox.MinValue))

        If Messages.Count > 0 Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, Messages), False)
        End If

        Return (Messages.Count = 0)
      End With
    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields

        ' Writes every field in one call; ClientInvoiceCreditLineID is Nothing for a line that has
        ' not been saved yet.
        Dim result As ProcResult = APSV.DataLayer.ClientInvoiceCreditLine.Save(.ClientInvoiceCreditLineID, .ClientInvoiceID, .DescriptionTextBox.Value, .ItemPriceTextBox.Value, .ItemQtyTextBox.Value, .NCRRefTextBox.Value, .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue, .RelatedClientInvoiceSummaryLineIDComboBox.SelectedValue, Nothing)

        'Successful Save...
        If result.Success Then
          ' Storing the returned ID means a later save from this screen passes that ID instead of
          ' Nothing.
          .ClientInvoiceCreditLineID = result.ReturnValue
          IsDirty = False
        Else

          ' Only non-validation failures are logged, but the user sees the error message on every
          ' failure.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result) 'DO NOT PASS IN THE DIALOGFORM. THIS IS NOT REQUIRED FOR THIS SCREEN.
          End If

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success

      End With

    End Function

  End Class

End Namespace
