' Loads one database user record into the editor's controls, saves the edited values back, and
' deletes the record. RefreshControls clears the fields on first use and takes the user ID from
' the spawn parameters. It then calls LoadScreenData to cache the row in SCREENDATA.CacheItem and
' binds each lookup list before setting its selected value. For a new user, several flags are
' taken from the selected role. Main_Save and Delete pass the current field values to the data
' layer and show its error message on failure, while IsDirty is cleared after a refresh and after
' a successful save.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL

Namespace DBUser.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Within this class IsDirty is only ever cleared: at the end of RefreshControls, so that
    ''' binding values does not count as an edit, and after a successful Main_Save.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    ''' <summary>
    ''' Holds the shared Fields, SpawnParameters and screen flags; this class reads IsInitialised
    ''' and IsAbortAndClose and writes HasRowVersionValidation.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(configuration As Configuration)
      Me._cfg = configuration
      Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' With an ID, this fetches the user row and throws ScreenDataException when the fetch fails
    ''' (flag False) or does not give a single row (flag True). With no ID the cache is set to
    ''' Nothing, and every read in RefreshControls is then guarded by DBUserID.HasValue.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If (.DBUserID.HasValue) Then
          Dim lCacheItem As Framework.CacheItem = APSV.DataLayer.DBUser.Get(.DBUserID)
          If Not lCacheItem.Success Then Throw New Structures.ScreenDataException(lCacheItem, False)
          If Not lCacheItem.IsSingleRow Then Throw New Structures.ScreenDataException(lCacheItem, True)
          SCREENDATA.CacheItem = lCacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events stay suppressed while values are assigned, so change handlers do not run on data
        ' that is still being loaded.
        WFSV.IsSuppressEvents = True

        ' On first use every field is reset before DBUserID is taken from the spawn parameters,
        ' and LoadScreenData then reads that ID.
        If Not _cfg.IsInitialised Then
          .DBUserID = Nothing
          .HasTwoFactor = False
          .IsSingleSignOn = False
          .PrevDBUserID = Nothing
          .PrevEmailAddress = Nothing
          .ClientIDComboBox.SelectedValue = Nothing
          .DefaultLocationIDComboBox.SelectedValue = Nothing
          .DisplayNameTextBox.Value = Nothing
          .EmailAddressTextBox.Value = Nothing
          .IsActiveCheckBox.IsChecked = False
          .IsStatementLimitExceededRecipientCheckBox.IsChecked = False
          .IsUseCase4AuthorisedCheckBox.IsChecked = False
          .OfficePhoneTextBox.Value = Nothing
          .SignatureImagePictureBox.Image = Nothing
          .UserInitialsTextBox.Value = Nothing
          .UserNameTextBox.Value = Nothing
          .UserRoleIDComboBox.SelectedValue = Nothing
          .IsWebUser = False
          .IsWindowsUser = False
          .IsAutoCollapseFilterPanelCheckBox.IsChecked = False
          .IsAutoCollapseLeftMenuCheckBox.IsChecked = False
          .DBUserID = _cfg.SpawnParameters.DBUserID
        End If

        ' The row must be cached before any GetSingleValue call below; if the configuration is
        ' flagged to abort, events are re-enabled and nothing is bound.
        LoadScreenData()
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If


        ' Each field follows one pattern: an existing user reads the cached row, and a new user
        ' keeps its current value except on first use, where a default is set. For example, a new
        ' user on first load gets IsActive checked and the other two checkboxes below unchecked.
        If .DBUserID.HasValue Then .HasTwoFactor = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.HASTWOFACTOR)
        If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then .HasTwoFactor = False
        If .DBUserID.HasValue Then .IsSingleSignOn = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISSINGLESIGNON)
        If .DBUserID.HasValue Then .PrevDBUserID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.DBUSERID)
        If .DBUserID.HasValue Then .PrevEmailAddress = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.EMAILADDRESS)
        ' The second argument is True only for a new user. The list is bound through Initialize
        ' before SelectedValue is set, so the stored client ID can match an item.
        SCREENDATA.ClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, Not .DBUserID.HasValue)
        If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False)
        .ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, Silos.Client_SimpleList.Fields.CLIENTID, Silos.Client_SimpleList.Fields.CLIENTNAME)
        If .DBUserID.HasValue Then .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.CLIENTID)
        ' Locations are fetched with Nothing and bound before the user's default location is
        ' selected, in the same order as the client list.
        SCREENDATA.DefaultLocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
        If Not SCREENDATA.DefaultLocationIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.DefaultLocationIDComboBox_CACHEITEM, False)
        .DefaultLocationIDComboBox.Initialize(SCREENDATA.DefaultLocationIDComboBox_CACHEITEM.Data, Silos.Location.Fields.LOCATIONID, Silos.Location.Fields.LOCATIONNAME)
        If .DBUserID.HasValue Then .DefaultLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.DEFAULTLOCATIONID)
        If .DBUserID.HasValue Then .DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.DISPLAYNAME)
        If .DBUserID.HasValue Then .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.EMAILADDRESS)
        If .DBUserID.HasValue Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISACTIVE)
        If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
        If .DBUserID.HasValue Then .IsStatementLimitExceededRecipientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISSTATEMENTLIMITEXCEEDEDRECIPIENT)
        If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then .IsStatementLimitExceededRecipientCheckBox.IsChecked = False
        If .DBUserID.HasValue Then .IsUseCase4AuthorisedCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISUSECASE4AUTHORISED)
        If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then .IsUseCase4AuthorisedCheckBox.IsChecked = False
        If .DBUserID.HasValue Then .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.OFFICEPHONE)
        If .DBUserID.HasValue Then .SignatureImagePictureBox.Image = SCREENDATA.CacheItem.GetSingleValue(Of Byte())(Silos.DBUser.Fields.SIGNATUREIMAGE)
        If .DBUserID.HasValue Then .UserInitialsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.USERINITIALS)
        If .DBUserID.HasValue Then .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DBUser.Fields.USERNAME)
        ' The role list must be bound before the lines below. For a new user they read the
        ' selected role to take its defaults.
        ' Admin roles are left out, but an admin user's own role is offered.
        Dim isAdminUser As Boolean = .DBUserID.HasValue AndAlso CType(APSV.DataLayer.DBUserRole.Get(False, SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.USERROLEID)), Framework.CacheItem).GetSingleValue(Of Boolean)(Silos.DBUserRole.Fields.ISADMIN)
        SCREENDATA.UserRoleIDComboBox_CACHEITEM = APSV.DataLayer.DBUserRole.Get(True, Nothing, Not isAdminUser)
        If Not SCREENDATA.UserRoleIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.UserRoleIDComboBox_CACHEITEM, False)
        .UserRoleIDComboBox.Initialize(SCREENDATA.UserRoleIDComboBox_CACHEITEM.Data, Silos.DBUserRole.Fields.USERROLEID, Silos.DBUserRole.Fields.USERROLENAME)
        If .DBUserID.HasValue Then .UserRoleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DBUser.Fields.USERROLEID)
        If .DBUserID.HasValue Then .IsWebUser = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISWEBUSER)
        ' For a new user, IsWebUser comes from the DBUserRole row of the selected role, while
        ' IsWindowsUser and both collapse flags below come from DBUserRole_SimpleList. With no
        ' role selected, these keep their current values.
        If Not .DBUserID.HasValue AndAlso .UserRoleIDComboBox.SelectedValue.HasValue Then .IsWebUser = CType(APSV.DataLayer.DBUserRole.Get(False, .UserRoleIDComboBox.SelectedValue), Framework.CacheItem).GetSingleValue(Of Boolean)(Silos.DBUserRole.Fields.ISWEBUSER)
        If .DBUserID.HasValue Then .IsWindowsUser = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISWINDOWSUSER)
        If Not .DBUserID.HasValue AndAlso .UserRoleIDComboBox.SelectedValue.HasValue Then .IsWindowsUser = CType(APSV.DataLayer.DBUserRole_SimpleList.Get(.UserRoleIDComboBox.SelectedValue), Framework.CacheItem).GetSingleValue(Of Boolean)(Silos.DBUserRole_SimpleList.Fields.ISWINDOWSUSER)
        ' The asterisk follows IsWindowsUser, which has just been set from the user row or from
        ' the role.
        If .IsWindowsUser Then
          .DefaultLocationIDComboBox_Label.Caption = "Default Location: *"
        Else
          .DefaultLocationIDComboBox_Label.Caption = "Default Location: "
        End If
        If .DBUserID.HasValue Then .IsAutoCollapseFilterPanelCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISAUTOCOLLAPSEFILTERPANEL)
        If Not .DBUserID.HasValue AndAlso .UserRoleIDComboBox.SelectedValue.HasValue Then .IsAutoCollapseFilterPanelCheckBox.IsChecked = CType(APSV.DataLayer.DBUserRole_SimpleList.Get(.UserRoleIDComboBox.SelectedValue), Framework.CacheItem).GetSingleValue(Of Boolean)(Silos.DBUserRole_SimpleList.Fields.ISAUTOCOLLAPSEFILTERPANEL)
        If .DBUserID.HasValue Then .IsAutoCollapseLeftMenuCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DBUser.Fields.ISAUTOCOLLAPSELEFTMENU)
        If Not .DBUserID.HasValue AndAlso .UserRoleIDComboBox.SelectedValue.HasValue Then .IsAutoCollapseLeftMenuCheckBox.IsChecked = CType(APSV.DataLayer.DBUserRole_SimpleList.Get(.UserRoleIDComboBox.SelectedValue), Framework.CacheItem).GetSingleValue(Of Boolean)(Silos.DBUserRole_SimpleList.Fields.ISAUTOCOLLAPSELEFTMENU)
        ' Re-enabling events and clearing IsDirty come last, after every assignment above.
        WFSV.IsSuppressEvents = False
        Me.IsDirty = False

      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Returns the display name as it currently stands in the text box, so a new user shows Nothing
    ''' until a name is typed.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.DisplayNameTextBox.Value
    End Function

    ''' <summary>
    ''' Validation messages are collected in lErrors, joined with CRLF and shown in one box; the
    ''' save may go ahead only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      Dim Fields As Fields = _cfg.Fields

      Dim lErrors As List(Of String) = New List(Of String)

      If lErrors.Count > 0 Then
        Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, lErrors), False)
      End If

      Return lErrors.Count = 0

    End Function

    Public Function Main_Save() As Boolean
      Dim Fields As Fields = _cfg.Fields
      ' Arguments are passed in the order of DBUser.Save's parameters, with CBool turning each
      ' checkbox state and HasTwoFactor into a Boolean.
      Dim lResult As DAL.Framework.ProcResult = APSV.DataLayer.DBUser.Save(Fields.DBUserID, Fields.DisplayNameTextBox.Value, Fields.EmailAddressTextBox.Value, CBool(Fields.IsActiveCheckBox.IsChecked), Fields.OfficePhoneTextBox.Value, Fields.UserInitialsTextBox.Value, Fields.UserNameTextBox.Value, Fields.UserRoleIDComboBox.SelectedValue, CBool(Fields.HasTwoFactor), Fields.ClientIDComboBox.SelectedValue, Fields.DefaultLocationIDComboBox.SelectedValue, CBool(Fields.IsAutoCollapseFilterPanelCheckBox.IsChecked), CBool(Fields.IsAutoCollapseLeftMenuCheckBox.IsChecked), Fields.SignatureImagePictureBox.Image, CBool(Fields.IsStatementLimitExceededRecipientCheckBox.IsChecked), CBool(Fields.IsUseCase4AuthorisedCheckBox.IsChecked))
      If lResult.Success Then
        ' A new user receives its ID from ReturnValue, so later saves and Delete act on the row
        ' just created.
        Fields.DBUserID = lResult.ReturnValue
        Me.IsDirty = False
      Else
        ' Only failures that are not validation failures are logged, but the user message is shown
        ' in both cases.
        If lResult.IsNotValidation Then MainForm.LogScreenProcResultError(lResult)
        Helpers.MessageBoxHelper.ShowOK(lResult.UserErrorMessage, False)
      End If
      ' This is set whether or not the save succeeded, so the calling screen can see the
      ' row-version outcome of either result.
      _cfg.HasRowVersionValidation = lResult.HasRowVersionValidation
      Return lResult.Success
    End Function

    Public Function Delete() As Boolean
      ' Deletes by the current DBUserID. Like Main_Save, it logs only failures that are not
      ' validation failures and always shows the user error message before returning False.
      Dim lResult As DAL.Framework.ProcResult = APSV.DataLayer.DBUser.Delete(_cfg.Fields.DBUserID)
      If lResult.Success Then
        Return True
      Else
        If lResult.IsNotValidation Then MainForm.LogScreenProcResultError(lResult)
        Helpers.MessageBoxHelper.ShowOK(lResult.UserErrorMessage, False)
        Return False
      End If
    End Function


  End Class

End Namespace
