' Moves data between the editor's fields and the data layer. RefreshControls, called from
' Configuration.Refresh, resets the fields on the first pass and loads the existing line into
' SCREENDATA.CacheItem when an ID is present. It then reloads the line-type list and copies the
' cached values into the controls. For a new line, it takes the invoice ID from the spawn
' parameters and the manual flag from the parent invoice instead. Main_PreSave checks minimum
' values, and Main_Save writes the fields back and keeps the returned ID.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.ComboBoxes.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientInvoiceDebitLine.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Read by Configuration.Refresh to decide whether controls must be reloaded; it is cleared
        ''' after each load and after each successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#Region " Load Screen Data "

        Private Sub LoadScreenData()

            Dim f = _cfg.Fields
            ' A Nothing ID means a new line is being added, so no row is fetched and the cache
            ' item is emptied.
            If f.ClientInvoiceDebitLineID IsNot Nothing Then

                Dim editObject = APSV.DataLayer.ClientInvoiceDebitLine.Get(f.ClientInvoiceDebitLineID)
                ' A failed query and a result other than exactly one row both throw
                ' ScreenDataException, differing only in the second constructor argument;
                ' Configuration.Refresh catches it.
                If Not editObject.Success Then Throw New ScreenDataException(editObject, False, False)
                If Not editObject.IsSingleRow Then Throw New ScreenDataException(editObject, True, False)
                SCREENDATA.CacheItem = editObject

            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End Sub

#End Region

#Region " Refresh "

        'Purpose:   Assign values to all displayed controls from cache objects and other possible sources
        ' Do not assign any control state here... (visibility, enabled etc)
        ' All control states and permissions assignements must be in the Business Logic Refresh method
        ' Do not call cache item save functions here
        'Arguments: None
        'Return:    None
        Public Sub RefreshControls()
            Dim f = _cfg.Fields


            ' Raised around every programmatic assignment below and lowered before each normal
            ' exit, including the early return.
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                ' The line ID is cleared with the other fields and then set from the spawn
                ' parameters last, so the rest of the method sees the ID the screen was opened
                ' with.
                f.ClientInvoiceDebitLineID = Nothing
                f.ClientInvoiceID = Nothing
                f.IsFutureVersion = False
                f.DebitCreditInvoiceLineTypeIDComboBox.SelectedValue = Nothing
                f.DescriptionTextBox.Value = Nothing
                f.ItemPriceTextBox.Value = Nothing
                f.ItemQtyTextBox.Value = Nothing
                f.IsManual = False
                f.ClientInvoiceDebitLineID = _cfg.SpawnParameters.ClientInvoiceDebitLineID
            End If

            'CACHE CODE
            LoadScreenData()

            ' The flag is lowered before leaving so it is not left raised when the screen is
            ' aborting.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Existing lines take their invoice ID and future-version flag from the cached row. A
            ' new line takes them on the first pass only: the spawn invoice ID and True. Later
            ' refreshes of a new line keep whatever the fields already hold.
            If f.ClientInvoiceDebitLineID IsNot Nothing Then f.ClientInvoiceID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(GALROREN.Common.DAL.Silos.ClientInvoiceDebitLine.Fields.CLIENTINVOICEID, True)
            If f.ClientInvoiceDebitLineID Is Nothing AndAlso Not _cfg.IsInitialised Then f.ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID
            If f.ClientInvoiceDebitLineID IsNot Nothing Then f.IsFutureVersion = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoiceDebitLine.Fields.ISFUTUREVERSION, True)
            If f.ClientInvoiceDebitLineID Is Nothing AndAlso Not _cfg.IsInitialised Then f.IsFutureVersion = True
            ' The line-type list is fetched and bound on every refresh, before the stored type is
            ' selected below, so that selection is made against the list just bound.
            SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM = APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.Get(Nothing, False, True)
            If Not SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM, False, False)
            f.DebitCreditInvoiceLineTypeIDComboBox.Initialize(SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.DebitCreditInvoiceLineType_SimpleList.Fields.DEBITCREDITINVOICELINETYPEID, GALROREN.Common.DAL.Silos.DebitCreditInvoiceLineType_SimpleList.Fields.LINETYPENAME)

            ' Only existing lines get values from the cache; for a new line these controls keep
            ' the values cleared on the first pass or any values entered since.
            If f.ClientInvoiceDebitLineID IsNot Nothing Then f.DebitCreditInvoiceLineTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(GALROREN.Common.DAL.Silos.ClientInvoiceDebitLine.Fields.DEBITCREDITINVOICELINETYPEID, True)
            If f.ClientInvoiceDebitLineID IsNot Nothing Then f.DescriptionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoiceDebitLine.Fields.DESCRIPTION, True)
            If f.ClientInvoiceDebitLineID IsNot Nothing Then f.ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(GALROREN.Common.DAL.Silos.ClientInvoiceDebitLine.Fields.ITEMPRICE, True)
            If f.ClientInvoiceDebitLineID IsNot Nothing Then f.ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(GALROREN.Common.DAL.Silos.ClientInvoiceDebitLine.Fields.ITEMQTY, True)
            If f.ClientInvoiceDebitLineID IsNot Nothing Then f.IsManual = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoiceDebitLine.Fields.ISMANUAL, True)
            ' A new line inherits IsManual from its parent invoice. For example, when opened with
            ' no line ID and invoice ID 42, invoice 42 is fetched and its ISMANUAL value is copied
            ' here.
            If f.ClientInvoiceDebitLineID Is Nothing AndAlso f.ClientInvoiceID IsNot Nothing Then f.IsManual = APSV.DataLayer.ClientInvoice.Get(f.ClientInvoiceID).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.ISMANUAL, True)

            WFSV.IsSuppressEvents = False
            IsDirty = False
        End Sub


#End Region

#Region " Validation "
        Public Sub SetControlInitialValues()

        End Sub


        'Purpose: Validation checks that must be done before we save - add error
        'validations and warnings where applicable
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields
                Dim validationMessages As New List(Of String)

                ' Empty values skip the check. If MinValue were 0 and the price -1, the message
                ' would read "* Item Price is less than the minimum value (0)".
                If .ItemPriceTextBox.Value IsNot Nothing AndAlso .ItemPriceTextBox.Value < .ItemPriceTextBox.MinValue Then validationMessages.Add($"* Item Price is less than the minimum value ({.ItemPriceTextBox.MinValue})")
                If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then validationMessages.Add($"* Item Qty is less than the minimum value ({.ItemQtyTextBox.MinValue})")

                ' All failures are shown together in one box, one per line, and the method returns
                ' False when any were found.
                If validationMessages.Count > 0 Then Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages), False)

                Return validationMessages.Count = 0
            End With
        End Function
#End Region

#Region " Save "

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' Passing the current line ID lets the same call cover both cases: Nothing for a
                ' new line, the stored ID for an existing one.
                Dim saveResult = APSV.DataLayer.ClientInvoiceDebitLine.Save(.ClientInvoiceDebitLineID,
                                                         .ClientInvoiceID,
                                                         .DescriptionTextBox.Value,
                                                         .ItemPriceTextBox.Value,
                                                         .ItemQtyTextBox.Value,
                                                         .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue,
                                                         Nothing)

                If saveResult.Success Then
                    ' Storing the returned ID means a later save from this screen passes that ID
                    ' instead of Nothing.
                    .ClientInvoiceDebitLineID = saveResult.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation results are logged; the user is shown
                    ' the message in every failure case.
                    If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceDebitLine\ClientInvoiceDebitLine.Editor\DataBinder.vb", NameOf(Main_Save))
                    Helpers.MessageBoxHelper.ShowOK(saveResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied whether the save succeeded or not, so the configuration always reflects
                ' the latest save attempt.
                _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation
                Return saveResult.Success
            End With
        End Function


#End Region

    End Class
End Namespace
