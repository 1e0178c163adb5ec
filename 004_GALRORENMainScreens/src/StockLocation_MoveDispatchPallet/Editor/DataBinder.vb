' Keeps the move-dispatch-pallet editor's controls in step with the shared Configuration and sends
' the move to the data layer. RefreshControls blanks the fields before the configuration is
' initialised. When a StockLocationID is known, it fills names from the SCREENDATA cache item;
' otherwise it seeds the pallet name from the spawn parameters and runs the custom validation.
' Main_Save executes the parent-location procedure and writes the returned ID back into Fields.
Imports RalnoRo.WinForms.Settings

Namespace StockLocation_MoveDispatchPallet.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after each refresh and after a successful save; nothing in this class sets it to
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration
      Me.IsDirty = False

    End Sub

    Private Sub LoadScreenData()

    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields
        ' Every exit path below, the abort exit and the normal end, sets this back to False, so
        ' handlers resume after the programmatic value changes.
        WFSV.IsSuppressEvents = True

        ' Only before the configuration is initialised: ID, type name and all four text values
        ' start blank, so a first load never shows stale values.
        If Not _cfg.IsInitialised Then
          .StockLocationID = Nothing
          .StockLocationTypeName = Nothing
          .ParentStockLocationNameTextBox.Value = Nothing
          .StockLocationNameTextBox.Value = Nothing
          .CurrentLocationNameTextBox.Value = Nothing
          .CurrentParentStockLocationNameTextBox.Value = Nothing
        End If

        LoadScreenData()

        ' Exit Sub skips the reset at the end, so suppression is turned off here as well; controls
        ' keep whatever the blanking step left.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each cached column is read only when an ID is present.
        If .StockLocationID.HasValue Then
          .StockLocationTypeName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME, True)
        End If

        If .StockLocationID.HasValue Then
          .ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME, True)
        End If

        If .StockLocationID.HasValue Then
          .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONNAME, True)
        End If

        ' With no ID on a first load, the pallet name comes from the spawn parameters and may
        ' itself be Nothing.
        If Not .StockLocationID.HasValue Then
          If Not _cfg.IsInitialised Then
            .StockLocationNameTextBox.Value = _cfg.SpawnParameters.StockLocationName
          End If
        End If

        ' The validation method sees the freshly loaded name; its result stays on
        ' _cfg.CustomMethodResult, and any message is shown straight away.
        If Not .StockLocationID.HasValue Then
          If Not .StockLocationNameTextBox.Value Is Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(.StockLocationNameTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If

        WFSV.IsSuppressEvents = False
        Me.IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim messageLines As New List(Of String)

        If messageLines.Count > 0 Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, messageLines), False)
        End If

        Return messageLines.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' Sends the typed parent name with the current ID (Nothing for a new entry); on success,
        ' ReturnValue replaces StockLocationID.
        Dim result As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletParentStockLocationID.Execute(CStr(.ParentStockLocationNameTextBox.Value), .StockLocationID)
        If result.Success Then
          .StockLocationID = result.ReturnValue
          Me.IsDirty = False
        Else
          ' Only failures that are not validation failures are logged, but the user message is
          ' shown for every failure.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result)
          End If
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied on success and failure alike, so the configuration reflects the latest save
        ' attempt.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With
    End Function

  End Class

End Namespace
