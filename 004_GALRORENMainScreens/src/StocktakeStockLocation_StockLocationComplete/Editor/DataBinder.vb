' Moves the stock-location record between the data layer and Fields. RefreshControls resets the
' fields on the first pass, takes the ID from the spawn parameters, loads the record into the
' shared SCREENDATA cache and copies out the location name. Main_Save sends the ID and answer to
' the completion procedure. Events are suppressed while fields are written, and IsDirty is cleared
' after each completed load or successful save; Configuration.Refresh reads IsDirty to decide
' whether to rebind.
Namespace StocktakeStockLocation_StockLocationComplete.Editor
Public Class DataBinder

#Region "Declarations"

#Region "Config"
  Private ReadOnly _cfg As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.Configuration
#End Region

#End Region

#Region "Properties"

#Region "AppDataProperties"


  ''' <summary>
  ''' Holds the details of the data on the control.
  ''' When the controls' data has been saved, this property should be set to false.
  ''' </summary>
  Public Property IsDirty() As Boolean = False
#End Region

#End Region

#Region "Methods "

#Region "Constructor/Dispose"
  Public Sub New(config As Global.GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.Configuration)
    _cfg = config
    IsDirty = False
  End Sub

#End Region

#Region "Data/Query Methods"

  ''' <summary>
  ''' A failed fetch, or a result that is not exactly one row, throws ScreenDataException for
  ''' Configuration.Refresh to catch. With no ID, the cache is cleared instead.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields

      If .StocktakeStockLocationID.HasValue Then
        Dim resultItem As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.StocktakeStockLocation.Get(.StocktakeStockLocationID)
        If Not resultItem.Success Then
          Throw New Common.Structures.ScreenDataException(resultItem, False, False)
        ElseIf Not resultItem.IsSingleRow Then
          Throw New Common.Structures.ScreenDataException(resultItem, True)
        End If
        SCREENDATA.CacheItem = resultItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

#End Region

#Region "Control Initial Render/ReRender/Dirty Method"

  Public Sub RefreshControls()
    'start the refresh process
    'turn of triggers and load cache, default all values, etc
    With _cfg.Fields

      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

      If Not _cfg.IsInitialised Then
        ' Runs only before the screen is initialised, so later refreshes keep the ID and answer
        ' already held in Fields.
        .StockLocationName = Nothing
        .StocktakeStockLocationID = Nothing
        .PendingCount = 0
        .PendingInPendingHUCount = Nothing
        .PendingInUnexpectedHUCount = Nothing
        .YNAnswerID = Nothing
        .WarningMessageTextBox.Value = Nothing

        ' This code here is used to set fields that can be set before the screens data is loaded
        .StocktakeStockLocationID = _cfg.SpawnParameters.StocktakeStockLocationID
      End If

      LoadScreenData()
      ' Events are turned back on for this early exit as well, so an abort does not leave them
      ' suppressed.
      If _cfg.IsAbortAndClose Then
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      'bind data to the controls

      If (.StocktakeStockLocationID) IsNot Nothing Then
        ' Relies on LoadScreenData having cached a single-row result whenever an ID is set.
        .StockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.STOCKLOCATIONNAME)
      End If

      If (.StocktakeStockLocationID) IsNot Nothing AndAlso Not _cfg.IsInitialised Then
        .YNAnswerID = 4
      End If

      If (.StocktakeStockLocationID) Is Nothing AndAlso Not _cfg.IsInitialised Then
        .YNAnswerID = 4
      End If

      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
      IsDirty = False
    End With
  End Sub


  Public Sub SetControlInitialValues()

  End Sub
#End Region

#Region "Refreshing of Controls Methods"
  Public Function GetScreenSubTitle() As String
    Return _cfg.Fields.StockLocationName
  End Function
#End Region

#Region "Save Methods"

  Public Function Main_PreSave() As Boolean

    With _cfg.Fields

      Dim messages As New List(Of String)
      If messages.Count > 0 Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages.ToArray))
      End If
      Return messages.Count = 0
    End With

  End Function
  Public Function Main_Save() As Boolean
    With _cfg.Fields
      ' On success, the procedure's return value replaces the ID. On failure, only non-validation
      ' errors are logged and the user message is always shown. The row-version flag is copied in
      ' both cases.
      Dim result As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.StocktakeStockLocation_Complete.Execute(.StocktakeStockLocationID, .YNAnswerID)
      If result.Success Then
        .StocktakeStockLocationID = result.ReturnValue
        IsDirty = False
      Else
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
      End If
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation
      Return result.Success
    End With
  End Function

#End Region
#End Region


End Class
End Namespace
