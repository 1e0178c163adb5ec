' Binds a contact editor screen to one contact record. RefreshControls calls LoadScreenData, which
' fetches the row into the shared SCREENDATA holder. It then copies that row into the controls, or
' fills defaults for a new contact, and loads the title list. Main_Save sends every control value
' back and stores the returned ContactID, and Delete removes the record by that ID. All state is
' shared through the configuration's Fields, its flags and SCREENDATA, and IsDirty is cleared
' whenever the controls match stored data.
Option Explicit On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL

Namespace Contact.Editor

Public Class DataBinder

   ''' <summary>
   ''' Cleared by the constructor, at the end of a full RefreshControls and after a successful save;
   ''' nothing in this class sets it to True.
   ''' </summary>
   Public Property IsDirty As Boolean

   ''' <summary>
   ''' Supplies Fields (the controls and the AddressID, ClientID, ContactID and ContactName values),
   ''' SpawnParameters and the IsInitialised, IsAbortAndClose and HasRowVersionValidation flags used
   ''' below.
   ''' </summary>
   Private ReadOnly _cfg As Configuration

   Public Sub New(ByVal configuration As Configuration)
      IsDirty = False
      _cfg = configuration
      IsDirty = False
   End Sub

   ''' <summary>
   ''' With a ContactID, the row is fetched and must come back successful and as a single row: a
   ''' failed fetch throws ScreenDataException, and a successful fetch for ID 42 that returns zero
   ''' or several rows throws the variant flagged True. Without a ContactID the cache item is set to
   ''' Nothing, so no row from a previously shown contact is left for RefreshControls to read.
   ''' </summary>
   Private Sub LoadScreenData()

      With _cfg.Fields

         'load data
         If .ContactID.HasValue Then
            Dim cacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.Contact.Get(.ContactID)
            If Not cacheItem.Success Then
               Throw New Common.Structures.ScreenDataException(cacheItem)
            ElseIf Not cacheItem.IsSingleRow Then
               Throw New Common.Structures.ScreenDataException(cacheItem, True)
            End If
            SCREENDATA.CacheItem = cacheItem
         Else
            SCREENDATA.CacheItem = Nothing
         End If

      End With

   End Sub

   ''' <summary>
   ''' Events stay suppressed while controls are assigned in code, and the flag is switched back off
   ''' on both exits.
   ''' </summary>
   Public Sub RefreshControls()

      With _cfg.Fields

         Settings.WFSV.IsSuppressEvents = True

         ' On the first call every field is blanked and the ContactID comes from the spawn
         ' parameters. On later calls the current IDs are kept, so a refresh after a save reloads
         ' the row the save returned.
         If Not _cfg.IsInitialised Then
            .AddressID = Nothing
            .ClientID = Nothing
            .ContactID = Nothing
            .ContactName = Nothing
            .DepartmentTextBox.Value = Nothing
            .EmailAddressTextBox.Value = Nothing
            .FaxNoTextBox.Value = Nothing
            .FirstNameTextBox.Value = Nothing
            .IsActiveCheckBox.IsChecked = False
            .IsConsignmentSummaryRecipientCheckBox.IsChecked = False
            .IsForeignAssetRecipientCheckBox.IsChecked = False
            .IsInvoiceRecipientCheckBox.IsChecked = False
            .IsKeyContactCheckBox.IsChecked = False
            .IsRepatAssetAllOwnerRecipientCheckBox.IsChecked = False
            .IsRepatAssetSuggestedOwnerRecipientCheckBox.IsChecked = False
            .IsStatementApprovalRecipientCheckBox.IsChecked = False
            .IsWEEECheckBox.IsChecked = False
            .LastNameTextBox.Value = Nothing
            .MobilePhoneTextBox.Value = Nothing
            .NotesTextBox.Value = Nothing
            .OfficePhoneTextBox.Value = Nothing
            .PositionTextBox.Value = Nothing
            .TitleIDComboBox.SelectedValue = Nothing
            .ShortAddressTextBox.Value = Nothing

            'Contact Detail Screen
            .ContactID = _cfg.SpawnParameters.ContactID

         End If

         'get whatever we need for popups first..
         LoadScreenData()

         ' Checked only after the data load; the early exit re-enables events but leaves IsDirty
         ' as it was.
         If _cfg.IsAbortAndClose Then
            Settings.WFSV.IsSuppressEvents = False
            Exit Sub
         End If

         ' Each value below is copied from the cached row only when an existing contact is being
         ' edited; with no ContactID the cache item is Nothing and is never read.
         If .ContactID.HasValue Then
            .AddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Contact.Fields.ADDRESSID)
         End If

         If .ContactID.HasValue Then
            .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Contact.Fields.CLIENTID)
         End If

         ' A new contact on its first load takes its client from the spawn parameters; on later
         ' refreshes the ClientID already held is left untouched.
         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .ClientID = _cfg.SpawnParameters.ClientID
         End If

         If .ContactID.HasValue Then
            .ContactName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.CONTACTNAME)
         End If

         If .ContactID.HasValue Then
            .DepartmentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.DEPARTMENT)
         End If

         If .ContactID.HasValue Then
            .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.EMAILADDRESS)
         End If

         If .ContactID.HasValue Then
            .FaxNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.FAXNO)
         End If

         If .ContactID.HasValue Then
            .FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.FIRSTNAME)
         End If

         If .ContactID.HasValue Then
            .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISACTIVE)
         End If

         ' New contacts start as active, while every recipient and flag checkbox below starts
         ' unchecked.
         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsActiveCheckBox.IsChecked = True
         End If

         If .ContactID.HasValue Then
            .IsConsignmentSummaryRecipientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISCONSIGNMENTSUMMARYRECIPIENT)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsConsignmentSummaryRecipientCheckBox.IsChecked = False
         End If

         If .ContactID.HasValue Then
            .IsForeignAssetRecipientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISFOREIGNASSETRECIPIENT)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsForeignAssetRecipientCheckBox.IsChecked = False
         End If

         If .ContactID.HasValue Then
            .IsInvoiceRecipientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISINVOICERECIPIENT)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsInvoiceRecipientCheckBox.IsChecked = False
         End If

         If .ContactID.HasValue Then
            .IsKeyContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISKEYCONTACT)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsKeyContactCheckBox.IsChecked = False
         End If

         If .ContactID.HasValue Then
            .IsRepatAssetAllOwnerRecipientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISREPATASSETALLOWNERRECIPIENT)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsRepatAssetAllOwnerRecipientCheckBox.IsChecked = False
         End If

         If .ContactID.HasValue Then
            .IsRepatAssetSuggestedOwnerRecipientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISREPATASSETSUGGESTEDOWNERRECIPIENT)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsRepatAssetSuggestedOwnerRecipientCheckBox.IsChecked = False
         End If

         If .ContactID.HasValue Then
            .IsStatementApprovalRecipientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISSTATEMENTAPPROVALRECIPIENT)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsStatementApprovalRecipientCheckBox.IsChecked = False
         End If

         If .ContactID.HasValue Then
            .IsWEEECheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Contact.Fields.ISWEEE)
         End If

         If Not .ContactID.HasValue AndAlso Not _cfg.IsInitialised Then
            .IsWEEECheckBox.IsChecked = False
         End If

         ' Runs after the WEEE checkbox has been set from the row or the default, so the asterisk
         ' on the Position label follows the loaded value: checked shows "Position: *", unchecked
         ' shows "Position: ".
         If .IsWEEECheckBox.IsChecked Then
            .PositionTextBox_Label.Caption = "Position: *"
         Else
            .PositionTextBox_Label.Caption = "Position: "
         End If

         If .ContactID.HasValue Then
            .LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.LASTNAME)
         End If

         If .ContactID.HasValue Then
            .MobilePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.MOBILEPHONE)
         End If

         If .ContactID.HasValue Then
            .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.NOTES)
         End If

         If .ContactID.HasValue Then
            .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.OFFICEPHONE)
         End If

         If .ContactID.HasValue Then
            .PositionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.POSITION)
         End If

         ' The title list is fetched on every refresh and throws if the fetch fails; it is bound
         ' to the combo box before the contact's stored TitleID is selected further down.
         SCREENDATA.TitleIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.Title.Get()

         If Not SCREENDATA.TitleIDComboBox_CACHEITEM.Success Then
            Throw New Common.Structures.ScreenDataException(SCREENDATA.TitleIDComboBox_CACHEITEM)
         End If

         .TitleIDComboBox.Initialize(SCREENDATA.TitleIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Title.Fields.TITLEID, Common.DAL.Silos.Title.Fields.TITLENAME)

         If .ContactID.HasValue Then
            .TitleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Contact.Fields.TITLEID)
         End If

         If .ContactID.HasValue Then
            .ShortAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Contact.Fields.SHORTADDRESS)
         End If

         'default to the given address
         If Not .ContactID.HasValue AndAlso .AddressID.HasValue Then
            ' Applies only when no contact is loaded but an AddressID is already held. That
            ' address is fetched separately to show its short address in place of the contact's
            ' own.
            .ShortAddressTextBox.Value = DirectCast(Common.Helpers.APSV.DataLayer.Address.Get(.AddressID), Common.DAL.Framework.CacheItem).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.SHORTADDRESS)
         End If

         Settings.WFSV.IsSuppressEvents = False

      End With

      ' Reached only on the full path, after every control holds stored or default values.
      IsDirty = False

   End Sub

   Public Sub SetControlInitialValues()

   End Sub

#Region " Main/Save/Delete "

   ''' <summary>
   ''' ContactName is filled only from a loaded row, so for a new contact this returns Nothing until
   ''' it has been saved and the screen refreshed.
   ''' </summary>
   Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.ContactName
   End Function

   ''' <summary>
   ''' Joins any collected messages one per line into a single message box. It returns True only
   ''' when the list is empty, so with no messages nothing is shown.
   ''' </summary>
   Public Function Main_PreSave() As Boolean

      Dim strErrMsgs As New List(Of String)

      With _cfg.Fields

         'Validate ..

      End With

      If strErrMsgs.Count > 0 Then
         MessageBoxHelper.ShowOK(String.Join(vbNewLine, strErrMsgs))
      End If

      Return strErrMsgs.Count = 0

   End Function

   ''' <summary>
   ''' Sends every control value, plus the AddressID, ClientID and ContactID, in one call; for a new
   ''' contact ContactID is Nothing. Returns the procedure's Success flag.
   ''' </summary>
   Public Function Main_Save() As Boolean

      Dim result As Common.DAL.Framework.ProcResult

      With _cfg.Fields

         result = Common.Helpers.APSV.DataLayer.Contact.Save(.AddressID,
                                                      .ClientID,
                                                      .ContactID,
                                                      .DepartmentTextBox.Value,
                                                      .EmailAddressTextBox.Value,
                                                      .FaxNoTextBox.Value,
                                                      .FirstNameTextBox.Value,
                                                      .IsActiveCheckBox.IsChecked,
                                                      .IsKeyContactCheckBox.IsChecked,
                                                      .LastNameTextBox.Value,
                                                      .MobilePhoneTextBox.Value,
                                                      .NotesTextBox.Value,
                                                      .OfficePhoneTextBox.Value,
                                                      .PositionTextBox.Value,
                                                      .TitleIDComboBox.SelectedValue,
                                                      .IsWEEECheckBox.IsChecked,
                                                      .IsRepatAssetAllOwnerRecipientCheckBox.IsChecked,
                                                      .IsConsignmentSummaryRecipientCheckBox.IsChecked,
                                                      .IsForeignAssetRecipientCheckBox.IsChecked,
                                                      .IsRepatAssetSuggestedOwnerRecipientCheckBox.IsChecked,
                                                      .IsInvoiceRecipientCheckBox.IsChecked,
                                                      .IsStatementApprovalRecipientCheckBox.IsChecked)

         ' The returned value becomes the ContactID, so a new contact turns into an existing one
         ' and the next RefreshControls loads it from the database.
         If result.Success Then : .ContactID = result.ReturnValue : IsDirty = False
         Else
            ' Only non-validation failures are logged, but the user message is shown for both
            ' kinds.
            If result.IsNotValidation Then : MainForm.LogScreenProcResultError(result) : End If
            MessageBoxHelper.ShowOK(result.UserErrorMessage)
         End If

         ' Copied whether or not the save succeeded, so the configuration always reflects the
         ' latest save attempt.
         _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      End With

      Return result.Success

   End Function

   ''' <summary>
   ''' Deletes by the current ContactID and returns True only on success; failures are logged and
   ''' shown exactly as in Main_Save.
   ''' </summary>
   Public Function Delete() As Boolean

      Dim result As Common.DAL.Framework.ProcResult

      Dim ret As Boolean

      With _cfg.Fields

         result = Common.Helpers.APSV.DataLayer.Contact.Delete(.ContactID)

         If result.Success Then
            ret = True
         Else
            If result.IsNotValidation Then : MainForm.LogScreenProcResultError(result) : End If
            MessageBoxHelper.ShowOK(result.UserErrorMessage)
            ret = False
         End If

      End With

      Return ret

   End Function

#End Region

End Class

End Namespace
