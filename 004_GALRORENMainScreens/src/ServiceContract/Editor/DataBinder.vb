' Moves service contract data between the editor's Fields and the data layer. RefreshControls,
' called from Configuration.Refresh, fills the fields and the three lookup combos with events
' suppressed. It uses stored values when Fields.ServiceContractID has a value, and first-load
' defaults or spawn parameters when it does not. Main_PreSave gathers blocking messages, and
' Main_Save sends the field values to ServiceContract.Save and keeps the returned ID. IsDirty is
' cleared after each complete load and after each successful save.
Imports RalnoRo.WinForms
Imports RalnoRo
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ServiceContract.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Read by Configuration.Refresh: when True, the controls are reloaded on the next refresh.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)

      _cfg = configuration
      IsDirty = False

    End Sub

    Private Sub LoadScreenData()

    End Sub

    ''' <summary>
    ''' A ScreenDataException thrown for a failed lookup list leaves through Finally, which turns
    ''' events back on. Configuration.Refresh then catches it and aborts the screen.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        Settings.IsSuppressEvents = True
        Try

        ' First load only: every field is cleared so that no earlier values survive before the
        ' branches below fill them.
        If Not _cfg.IsInitialised Then
          .IsActive = False
          .IsAllAssetModel = False
          .IsDefault = False
          .Notes = Nothing
          .ServiceContractID = Nothing
          .StoreAfterDays = Nothing
          .AssetTypeIDComboBox.SelectedValue = Nothing
          .ClientIDComboBox.SelectedValue = Nothing
          .ServiceContractNameTextBox.Value = Nothing
          .ServiceTypeIDComboBox.SelectedValue = Nothing

        End If

        LoadScreenData()

        ' The Finally below switches events back on when leaving early too.
        If _cfg.IsAbortAndClose Then
          Exit Sub
        End If
#Region "ServiceContract"
        ' Each value comes from the record when an ID is present. For a new contract, only the
        ' first load sets defaults (active True, the other two flags False), so later refreshes
        ' keep what the user entered.
        If .ServiceContractID.HasValue Then
          .IsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISACTIVE, True)
        End If
        If Not .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
          .IsActive = True
        End If
        If .ServiceContractID.HasValue Then
          .IsAllAssetModel = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISALLASSETMODEL, True)
        End If
        If Not .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
          .IsAllAssetModel = False
        End If
        If .ServiceContractID.HasValue Then
          .IsDefault = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISDEFAULT, True)
        End If
        If Not .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
          .IsDefault = False
        End If
        If .ServiceContractID.HasValue Then
          .Notes = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.NOTES, True)
        End If
        If .ServiceContractID.HasValue Then
          .StoreAfterDays = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.STOREAFTERDAYS, True)
        End If
#End Region


#Region "AssetType"

        ' The lookup list is fetched again on every reload, and a failed result aborts the whole
        ' load by throwing.
        SCREENDATA.AssetTypeIDComboBox_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)

        If Not SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.AssetTypeIDComboBox_CACHEITEM, False, False)
        End If

        .AssetTypeIDComboBox.Initialize(SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

        If .ServiceContractID.HasValue Then
          .AssetTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.ASSETTYPEID, True)
        End If

        If Not .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
          ' For a new contract on first load, the combo is preselected from the spawn parameters;
          ' for example, an AssetTypeID of 4 passed in leaves asset type 4 selected.
          .AssetTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
        End If


#End Region

#Region "Client"

        ' The second argument is True for a new contract and False for an existing one, so the
        ' client list can differ between adding and editing.
        SCREENDATA.ClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, Not .ServiceContractID.HasValue, True, False, False, False, False, False, False, Nothing)

        If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False, False)
        End If

        .ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

        If .ServiceContractID.HasValue Then
          .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.CLIENTID, True)
        End If

        If Not .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
          .ClientIDComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
        End If


#End Region

#Region "ServiceContractName"
        If .ServiceContractID.HasValue Then
          .ServiceContractNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.SERVICECONTRACTNAME, True)
        End If

#End Region

#Region "ServiceType"

        SCREENDATA.ServiceTypeIDComboBox_CACHEITEM = APSV.DataLayer.ServiceType.Get(Nothing)

        If Not SCREENDATA.ServiceTypeIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.ServiceTypeIDComboBox_CACHEITEM, False, False)
        End If

        .ServiceTypeIDComboBox.Initialize(SCREENDATA.ServiceTypeIDComboBox_CACHEITEM.Data, Silos.ServiceType.Fields.SERVICETYPEID, Silos.ServiceType.Fields.SERVICETYPENAME)

        If .ServiceContractID.HasValue Then
          .ServiceTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICETYPEID, True)
        End If

        If Not .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
          .ServiceTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.ServiceTypeID
        End If


#End Region

#Region "initial refresh for changed events"

        ' Change events were suppressed while the combo was set, so for a new contract with a
        ' preselected service type the change handler is run by hand here. Any message in its
        ' result is shown to the user.
        If Not .ServiceContractID.HasValue AndAlso .ServiceTypeIDComboBox.SelectedValue IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.ServiceTypeIDComboBox_SelectedValueChanged(.ServiceTypeIDComboBox, Nothing)

          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If

        End If


#End Region

        ' Reached only when every lookup succeeded, so a failed load leaves IsDirty as it was.
        IsDirty = False

        Finally
          Settings.IsSuppressEvents = False
        End Try

      End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub


    ''' <summary>
    ''' Collects messages into one list and shows them joined with line breaks in a single OK box.
    ''' Returns True only when no messages were added.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields

        Dim Messages As New List(Of String)

        If Messages.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, Messages), False)
        End If

        Return (Messages.Count = 0)

      End With

    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields

        ' Calling .Value on the three Boolean fields requires them to hold a value, which the
        ' first-load branch of RefreshControls provides for a new contract.
        Dim ProcResult = APSV.DataLayer.ServiceContract.Save(
          .AssetTypeIDComboBox.SelectedValue,
          .ClientIDComboBox.SelectedValue,
          .IsActive.Value,
          .Notes,
          .ServiceContractID,
          .ServiceContractNameTextBox.Value,
          .ServiceTypeIDComboBox.SelectedValue,
          .IsDefault.Value,
          .StoreAfterDays,
          .IsAllAssetModel.Value)

        If ProcResult.Success Then
          ' With the returned ID stored, RefreshControls and the next save treat the contract as
          ' existing.
          .ServiceContractID = ProcResult.ReturnValue
          IsDirty = False

        Else

          ' Only non-validation failures are logged, but the user sees the error message in both
          ' cases.
          If ProcResult.IsNotValidation Then

            My.Forms.MainForm.LogScreenProcResultError(ProcResult)

          End If
          MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied whether or not the save succeeded; the function's result is set through its name.
        _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation
        Main_Save = ProcResult.Success

      End With

    End Function

  End Class

End Namespace
