Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.GALROREN.Main
Imports RalnoRo.WinForms
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common

Namespace DebitCreditInvoiceLineType.Editor
''' <summary>
''' Moves data between the stored line type row, the combo datasources and the screen fields.
''' IsDirty records unsaved edits.
''' </summary>
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

  Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  ''' <summary>
  ''' With an ID, exactly one row must come back. A failure or any other row count throws
  ''' ScreenDataException, which Refresh turns into an abort. Without an ID, the cache is cleared
  ''' for an add.
  ''' </summary>
  Private Sub LoadScreenData()

    Dim f As Fields = _cfg.Fields

    ' When being called from another form the value of DebitCreditInvoiceLineTypeID can be spawned
    If f.DebitCreditInvoiceLineTypeID.HasValue Then
      Dim cacheItem As DAL.Framework.CacheItem = APSV.DataLayer.DebitCreditInvoiceLineType.Get(f.DebitCreditInvoiceLineTypeID)
      If cacheItem.Success = False Then Throw New ScreenDataException(cacheItem)
      If cacheItem.IsSingleRow = False Then Throw New ScreenDataException(cacheItem, True)
      ' We wish to store and re-use the cacheItem for this screen
      SCREENDATA.CacheItem = cacheItem
    Else
      SCREENDATA.CacheItem = Nothing
    End If

  End Sub

  Public Sub RefreshControls()

    Dim f As Fields = _cfg.Fields
    ' Events stay suppressed while values are loaded so that setting controls does not fire the
    ' change handlers. Both exit paths below set this back to False.
    WFSV.IsSuppressEvents = True

    ' Set all ID Fields to their initial values 
    If _cfg.IsInitialised = False Then

      ' This runs only on the first load. Later refreshes keep the ID, which after a save holds
      ' the returned key.
      f.DebitCreditInvoiceLineTypeID = Nothing
      f.InvoiceTypeIDComboBox.SelectedValue = Nothing
      f.IsNCRRefReqCheckBox.IsChecked = False
      f.LineTypeNameTextBox.Value = Nothing
      f.NominalCodeIDComboBox.SelectedValue = Nothing

      f.DebitCreditInvoiceLineTypeID = _cfg.SpawnParameters.DebitCreditInvoiceLineTypeID
    End If

    LoadScreenData()

    ' Recheck abort after LoadScreendata to see if this function requires aborting
    If _cfg.IsAbortAndClose Then
      WFSV.IsSuppressEvents = False
      Exit Sub
    End If

    ' Repopulate the Combo box contents
    ' Retain the original cache item so that it is still specific to this particular screen
    SCREENDATA.InvoiceTypeIDComboBox_CACHEITEM = APSV.DataLayer.InvoiceType.Get(True)
    If SCREENDATA.InvoiceTypeIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.InvoiceTypeIDComboBox_CACHEITEM)

    ' The combo is filled before SelectedValue is set, so the stored ID has a matching item to
    ' select.
    f.InvoiceTypeIDComboBox.Initialize(SCREENDATA.InvoiceTypeIDComboBox_CACHEITEM.Data, DAL.Silos.InvoiceType.Fields.INVOICETYPEID, DAL.Silos.InvoiceType.Fields.INVOICETYPENAME)
    If f.DebitCreditInvoiceLineTypeID.HasValue Then f.InvoiceTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DebitCreditInvoiceLineType.Fields.INVOICETYPEID, True)

    ' Ensures that for an add the row is set the value from the Spawn parameters
    If f.DebitCreditInvoiceLineTypeID.HasValue = False AndAlso _cfg.IsInitialised = False Then
      f.InvoiceTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.InvoiceTypeID
    End If
    If f.DebitCreditInvoiceLineTypeID.HasValue Then
      f.IsNCRRefReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.DebitCreditInvoiceLineType.Fields.ISNCRREFREQ, True)
    End If
    If f.DebitCreditInvoiceLineTypeID.HasValue = False AndAlso _cfg.IsInitialised = False Then
      f.IsNCRRefReqCheckBox.IsChecked = False
    End If
    If f.DebitCreditInvoiceLineTypeID.HasValue Then
      f.LineTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.DebitCreditInvoiceLineType.Fields.LINETYPENAME, True)
    End If

    ' Repopulate the Combo box contents
    ' Retain the original cache item so that it is still specific to this particular screen
    SCREENDATA.NominalCodeIDComboBox_CACHEITEM = APSV.DataLayer.NominalCode.Get(f.DebitCreditInvoiceLineTypeID.HasValue = False)
    If SCREENDATA.NominalCodeIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.NominalCodeIDComboBox_CACHEITEM)

    f.NominalCodeIDComboBox.Initialize(SCREENDATA.NominalCodeIDComboBox_CACHEITEM.Data, DAL.Silos.NominalCode.Fields.NOMINALCODEID, DAL.Silos.NominalCode.Fields.NOMINALFULLNAME)
    If f.DebitCreditInvoiceLineTypeID.HasValue Then f.NominalCodeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DebitCreditInvoiceLineType.Fields.NOMINALCODEID, True)

    WFSV.IsSuppressEvents = False
    IsDirty = False
  End Sub

  Public Sub SetControlInitialValues()
  End Sub

  ''' <summary>
  ''' Messages are joined one per line in a single box, and saving proceeds only when the list is
  ''' empty.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

    Dim f As Fields = _cfg.Fields
    Dim validationErrorMessages As New List(Of String)

    'Check if Error count > 0 then display error messages

    If validationErrorMessages.Count > 0 Then
      MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrorMessages))
    End If

    Return validationErrorMessages.Count = 0
  End Function

  Public Function Main_Save() As Boolean

    Dim f As Fields = _cfg.Fields

    Dim pr As ProcResult = APSV.DataLayer.DebitCreditInvoiceLineType.Save(f.DebitCreditInvoiceLineTypeID, f.InvoiceTypeIDComboBox.SelectedValue, f.IsNCRRefReqCheckBox.IsChecked.Value, CStr(f.LineTypeNameTextBox.Value), f.NominalCodeIDComboBox.SelectedValue)

    If pr.Success Then
      ' As the save database function returns the PK we store and re-use that primary key for following saves (in case the data was an initial add)
      f.DebitCreditInvoiceLineTypeID = pr.ReturnValue
      IsDirty = False
    Else
      ' Every failure is shown to the user, but only failures that are not validation failures are
      ' logged.
      If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
      MessageBoxHelper.ShowOK(pr.UserErrorMessage())
    End If

    ' The row-version flag is copied on both success and failure.
    _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
    Return pr.Success
  End Function


End Class
End Namespace
