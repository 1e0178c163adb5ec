' Moves data between the stocktake-location row and the dialog's fields. RefreshControls resets
' the fields on the first load, fetches the row for the spawned StocktakeStockLocationID through
' LoadScreenData, copies its flags and location name into Fields, and fills the Yes/No combo box.
' Main_Save then sends the location ID and chosen answer to the completion procedure. IsDirty is
' cleared after each refresh and after a successful save, and Configuration.Refresh reads it to
' decide whether to reload.
Imports GALROREN.Common.DAL.Silos

Namespace StocktakeStockLocation_StockCageComplete.Editor
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

#Region " Load Screen Data "

    Private Sub LoadScreenData()
      With _cfg.Fields
        ' With no ID the cached row is cleared; otherwise the fetch must succeed and return
        ' exactly one row, else a ScreenDataException reaches the catch in Configuration.Refresh
        ' and aborts the screen.
        If Not .StocktakeStockLocationID Is Nothing Then
          Dim result As Common.DAL.Framework.CacheItem

          result = Common.Helpers.APSV.DataLayer.StocktakeStockLocation.Get(.StocktakeStockLocationID)
          If Not result.Success Then
            Throw New Common.Structures.ScreenDataException(result, False, False)
          End If

          If Not result.IsSingleRow Then
            Throw New Common.Structures.ScreenDataException(result, True, False)
          End If

          SCREENDATA.CacheItem = result
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

#End Region

    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events are suppressed while values are set so combo-box handlers do not fire during
        ' loading.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        If Not _cfg.IsInitialised Then
          ' not initialised - populate from params / defaults / controls as required

          .HasPending = False
          .IsAssetAudit = False
          .IsDispatchPalletAssetWithReSort = False

          .StockLocationName = Nothing
          .StocktakeStockLocationID = Nothing
          .PendingCount = Nothing
          .PendingInAssetAuditCount = Nothing
          .PendingInvalidAssetCount = Nothing
          .WarningMessageTextBox.Value = Nothing
          .YNAnswerIDComboBox.SelectedValue = Nothing

          ' On the first load the ID comes only from the spawn parameters; later refreshes keep
          ' the value already in Fields, including one replaced by Main_Save.
          .StocktakeStockLocationID = _cfg.SpawnParameters.StocktakeStockLocationID
        End If

        Me.LoadScreenData()

        ' Stops before reading the row if the screen is already flagged to abort, re-enabling
        ' events first.
        If _cfg.IsAbortAndClose Then
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' populate screen data with latest values (opt)
        If .StocktakeStockLocationID IsNot Nothing Then
          ' When the ID is Nothing these flags and the name are not read, so they keep their reset
          ' or earlier values.
          .HasPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(StocktakeStockLocation.Fields.HASPENDING, True)
        End If

        ' The label gains a trailing asterisk only when HasPending is True.
        If .HasPending = True Then
          .YNAnswerIDComboBox_Label.Caption = "Mark Pending Assets As Missing?: *"
        Else
          .YNAnswerIDComboBox_Label.Caption = "Mark Pending Assets As Missing?: "
        End If

        If .StocktakeStockLocationID IsNot Nothing Then
          .IsAssetAudit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(StocktakeStockLocation.Fields.ISASSETAUDIT, True)
        End If

        If .StocktakeStockLocationID IsNot Nothing Then
          .IsDispatchPalletAssetWithReSort = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(StocktakeStockLocation.Fields.ISDISPATCHPALLETASSETWITHRESORT, True)
        End If

        If .StocktakeStockLocationID IsNot Nothing Then
          .StockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of String)(StocktakeStockLocation.Fields.STOCKLOCATIONNAME, True)
        End If

        ' The Yes/No list is fetched again on every refresh and bound using its ID and name
        ' columns; a failed fetch aborts the screen like a failed row fetch.
        SCREENDATA.YNAnswerIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
        If Not SCREENDATA.YNAnswerIDComboBox_CACHEITEM.Success Then
          Throw New Common.Structures.ScreenDataException(SCREENDATA.YNAnswerIDComboBox_CACHEITEM, False, False)
        End If

        .YNAnswerIDComboBox.Initialize(SCREENDATA.YNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)

        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        Me.IsDirty = False

      End With
    End Sub

    Public Sub SetControlInitialValues()
      ' nothing - changing enability may undo this
    End Sub

    ''' <summary>
    ''' Returns Nothing until a row has been loaded.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      With _cfg.Fields
        Return .StockLocationName
      End With
    End Function

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim validations As New List(Of String)

        ' Any collected messages are joined one per line into a single box; the save proceeds only
        ' when the list is empty.
        If validations.Count > 0 Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, validations), False)
        End If

        Return validations.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim procResult As Common.DAL.Framework.ProcResult

        procResult = Common.Helpers.APSV.DataLayer.StocktakeStockLocation_Complete.Execute(.StocktakeStockLocationID, .YNAnswerIDComboBox.SelectedValue)

        If procResult.Success Then
          ' On success the returned value replaces the stored location ID.
          .StocktakeStockLocationID = procResult.ReturnValue
          Me.IsDirty = False

        Else
          ' Only non-validation failures are logged, but the user sees the error message on every
          ' failure.
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult, , "Main_Save")
          End If
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied on success and failure alike, so Configuration always holds the flag from the
        ' latest procedure result.
        _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

        Return procResult.Success
      End With
    End Function

  End Class
End Namespace
