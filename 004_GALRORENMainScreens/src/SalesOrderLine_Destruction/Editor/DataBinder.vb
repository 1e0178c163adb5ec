' Loads the destruction screen's fields and submits the destroy request. RefreshControls resets
' the fields on first show and reads asset values from SCREENDATA.CacheItem when an AssetID is
' set. It also binds the yes/no list to the SIM combo box and clears IsDirty. Main_Save passes the
' field values to the SalesOrderLine_Destroy procedure and, on success, stores the returned value
' as the AssetID.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_Destruction.Editor
Public Class DataBinder
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cleared after a full refresh and after a successful save. Configuration.Refresh reloads the
  ''' controls while it is True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  Private Sub LoadScreenData()

  End Sub

  Public Sub RefreshControls()
    Dim screenFields As Fields = _cfg.Fields
    'Suppressing events so that the Checked Changed events does not get raised AFTER IsDirty is set to False
    WFSV.IsSuppressEvents = True

    ' Runs only before the screen has been initialised, giving a first show blank fields.
    If Not _cfg.IsInitialised Then
      With screenFields
        .AssetID = Nothing
        .IsSIMRecoveryAtDestruction = False
        .SalesOrderLineID = Nothing
        .StockCageStockLocationName = Nothing
        .AssetSerialNoTextBox.Value = Nothing
        .SIMIMEINoTextBox.Value = Nothing
        .SIMRecoveredYNAnswerIDComboBox.SelectedValue = Nothing

      End With
    End If

    LoadScreenData()

    ' Events are switched back on before the early exit, so an abort does not leave them
    ' suppressed.
    If _cfg.IsAbortAndClose Then
      WFSV.IsSuppressEvents = False
      Exit Sub
    End If


    With screenFields
      If .AssetID.HasValue Then
        .IsSIMRecoveryAtDestruction = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Asset_Search.Fields.ISSIMRECOVERYATDESTRUCTION, True)
      End If

      ' A trailing asterisk marks the SIM question as required when the asset is flagged for SIM
      ' recovery at destruction.
      If .IsSIMRecoveryAtDestruction Then
        .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: *"
      Else
        .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: "
      End If
      If .AssetID.HasValue Then
        .SalesOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Asset_Search.Fields.SALESORDERLINEID, True)
      End If
      If .AssetID.HasValue Then
        .StockCageStockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Asset_Search.Fields.STOCKCAGESTOCKLOCATIONNAME, True)
      End If
      ' With no asset loaded on first show, the stock location comes from the spawn parameters
      ' instead of the cache.
      If Not .AssetID.HasValue AndAlso Not _cfg.IsInitialised Then
        .StockCageStockLocationName = _cfg.SpawnParameters.StockCageStockLocationName
      End If
      If .AssetID.HasValue Then
        .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Asset_Search.Fields.ASSETSERIALNO, True)
      End If
      ' On first show the serial was just cleared, so this validation runs only on later refreshes
      ' where a serial was typed without a matching asset.
      If Not .AssetID.HasValue AndAlso .AssetSerialNoTextBox.Value IsNot Nothing Then
        _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(.AssetSerialNoTextBox, Nothing)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If
      If .AssetID.HasValue Then
        .SIMIMEINoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Asset_Search.Fields.SIMIMEINO, True)
      End If
      ' The yes/no list is fetched on every refresh. A failed fetch throws a ScreenDataException,
      ' which Configuration.Refresh turns into an abort.
      SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM = APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)

      If Not SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM.Success Then
        Throw New Common.Structures.ScreenDataException(SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM, False, False)
      End If

      ' Binds YNANSWERID as each item's value and YNANSWERNAME as its display text.
      .SIMRecoveredYNAnswerIDComboBox.Initialize(SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer_YesNo.Fields.YNANSWERID, YNAnswer_YesNo.Fields.YNANSWERNAME)

      If .AssetID.HasValue Then
        .SIMRecoveredYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Asset_Search.Fields.SIMRECOVEREDYNANSWERID, True)
      End If
    End With

    ' IsDirty is cleared only after events are back on, so changes made while loading never count
    ' as edits.
    WFSV.IsSuppressEvents = False
    IsDirty = False
  End Sub

  Public Sub SetControlInitialValues()
  End Sub

  ''' <summary>
  ''' Returns True when no messages were collected. Any that are collected are shown together, one
  ''' per line.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    Dim screenFields As Fields = _cfg.Fields
    Dim l As New List(Of String)

    If l.Count > 0 Then
      MessageBoxHelper.ShowOK(String.Join(vbCrLf, l), False)
    End If

    Return (l.Count = 0)
  End Function

  Public Function Main_Save() As Boolean
    Dim screenFields As Fields = _cfg.Fields
    Dim procResult As ProcResult = APSV.DataLayer.SalesOrderLine_Destroy.Execute(
      screenFields.SalesOrderLineID,
      False,
      screenFields.StockCageStockLocationName,
      False,
      CStr(screenFields.SIMIMEINoTextBox.Value),
      screenFields.SIMRecoveredYNAnswerIDComboBox.SelectedValue
    )

    If procResult.Success Then
      ' With AssetID set, later refreshes read the asset's values from the cache instead of the
      ' spawn parameters.
      screenFields.AssetID = procResult.ReturnValue
      IsDirty = False
    Else
      ' Only non-validation failures are logged, but the user sees the error message either way.
      If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    End If

    ' Recorded whether or not the save succeeded.
    _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

    Return procResult.Success
  End Function
End Class
End Namespace
