Imports RalnoRo.WinForms.Helpers

Namespace RepatAssetAction.Editor
  ''' <summary>
  ''' Loads control values from cache items, the data layer and spawn parameters, and tracks whether
  ''' the user changed anything.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

#Region " GetSet Dirtyable "
    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    Private _IsDirty As Boolean = False
    Public Property IsDirty As Boolean
      Get
        Return _IsDirty
      End Get
      Set(ByVal value As Boolean)
        _IsDirty = value
      End Set
    End Property


#End Region

#Region " Methods "
    Private Sub LoadScreenData()
    End Sub

    ' Sets the control values for the screen's controls
    Public Sub RefreshControls()

      ' Set controls to cacheItems
      ' This will run if a screen has been changed at all or has not yet been initialised
      ' It checks whether the screen has been initialised


      With _cfg.Fields              'Using block for _cfg.Fields, so don't need to reference _cfg.Fields each time
        ' Suppression stops the value assignments below from firing the TextChanged and
        ' SelectedValueChanged handlers. Each normal exit turns it back off.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        ' Values are cleared only on first show. Returning to the screen keeps the user's current
        ' state.
        If _cfg.IsInitialised = False Then
          'Initial control values only set when screen first initialised.
          'If we are coming back to page after select another item we should retain the state
          .ClientID = Nothing
          .RepatAssetActionID = Nothing
          .ActionTextTextBox.Value = Nothing
          .ClaimOwnershipYNAnswerIDComboBox.SelectedValue = Nothing
          .OwnerClientIDComboBox.SelectedValue = Nothing
          .ImportProgressTextBox.Value = Nothing
          .ClaimOwnershipYNAnswer_IsYes = False
          .OwnerClientName = Nothing
        End If

        'Load screen data into the databinder object
        LoadScreenData()

        ' This early exit restores event handling, which would otherwise stay suppressed for the
        ' whole application.
        If _cfg.IsAbortAndClose Then
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' For form mode, set the FieldsDictionary field value to the cacheItem value that has just been reloaded
        ' This is to initialise control value before setting the cacheItems for the controls
        ' Lookup the GetSingleValue value for the form and set the .value here to the cache item value
        If .RepatAssetActionID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.OWNERCLIENTID, True)


        ' A new action takes its client from the spawn parameters, and only on first spawn, so
        ' later refreshes keep any change.
        If .RepatAssetActionID.HasValue = False AndAlso _cfg.IsInitialised = False Then
          'Only set initial spawn call value when screen is first spawned
          .ClientID = _cfg.SpawnParameters.ClientID
        End If

        If .RepatAssetActionID.HasValue Then .ActionTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.ACTIONTEXT, True)

        SCREENDATA.ClaimOwnershipYNAnswerIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
        ' A failed lookup throws ScreenDataException. Refresh catches it and aborts the screen.
        If SCREENDATA.ClaimOwnershipYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.ClaimOwnershipYNAnswerIDComboBox_CACHEITEM, False, False)
        .ClaimOwnershipYNAnswerIDComboBox.Initialize(SCREENDATA.ClaimOwnershipYNAnswerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERID, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)

        If .RepatAssetActionID.HasValue Then .ClaimOwnershipYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.CLAIMOWNERSHIPYNANSWERID, True)

        ' The first argument is True only for a new action, where no RepatAssetActionID is set.
        SCREENDATA.OwnerClientIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.Get(Not .RepatAssetActionID.HasValue, True, Nothing, Nothing)
        If SCREENDATA.OwnerClientIDComboBox_CACHEITEM.Success = False Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.OwnerClientIDComboBox_CACHEITEM, False, False)
        .OwnerClientIDComboBox.Initialize(SCREENDATA.OwnerClientIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)
        If .RepatAssetActionID.HasValue Then .OwnerClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.OWNERCLIENTID, True)
        ' The spawn owner client is applied last, so on first spawn of a new action it wins over
        ' the cleared value.
        If .RepatAssetActionID.HasValue = False AndAlso _cfg.IsInitialised = False Then
          'Only set initial spawn call value when screen is first spawned
          .OwnerClientIDComboBox.SelectedValue = _cfg.SpawnParameters.OwnerClientID
        End If

        If .RepatAssetActionID.HasValue Then .ClaimOwnershipYNAnswer_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.CLAIMOWNERSHIPYNANSWER_ISYES, True)
        If .RepatAssetActionID.HasValue = False Then
          ' For a new action, IsYes is looked up from the selected answer. If nothing is selected,
          ' the flag keeps its earlier value, which is False on first show.
          If .ClaimOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then .ClaimOwnershipYNAnswer_IsYes = GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.Get(.ClaimOwnershipYNAnswerIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.ISYES, True)
        End If
        ' A null IsYes counts as No. The asterisk marks Action Text as required only when
        ' ownership is claimed.
        Select Case .ClaimOwnershipYNAnswer_IsYes.GetValueOrDefault(False)
          Case True : .ActionTextTextBox_Label.Caption = "Action Text: *"
          Case Else : .ActionTextTextBox_Label.Caption = "Action Text: "
        End Select

        If .RepatAssetActionID.HasValue Then .OwnerClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.RepatAssetAction.Fields.OWNERCLIENTNAME, True)
        ' For a new action, the owner name comes from the ClientID client. It becomes the screen
        ' subtitle through GetScreenSubTitle.
        If .RepatAssetActionID.HasValue = False AndAlso .ClientID.HasValue Then
          .OwnerClientName = GALROREN.Common.Helpers.APSV.DataLayer.Client.Get(.ClientID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
        End If

        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' Cleared only after all controls are loaded, so the loading itself never counts as a user
        ' edit.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function GetScreenSubTitle() As String
      GetScreenSubTitle = _cfg.Fields.OwnerClientName
    End Function
#End Region

#Region " Validation "
    ''' <summary>
    ''' Returns True only when no message was gathered. All messages appear together in one box,
    ''' joined by new lines.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        ' Set up a list to fill with validation messages
        Dim validationMessages As New List(Of String)

        ' If there are any, display them all in one hit to the user
        If validationMessages.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages), False)
        End If
        Return validationMessages.Count = 0
      End With
    End Function
#End Region
  End Class

End Namespace
