' Moves address data between the data layer and the editor's fields. RefreshControls, called from
' Configuration.Refresh, blanks the fields on first load and takes AddressID from the spawn
' parameters. It then loads the address row into SCREENDATA.CacheItem and copies its columns into
' the controls with events suppressed. Main_Save sends the field values to the data layer and
' keeps the returned ID; Delete removes the row for the current AddressID.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Address.Editor
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Read by Configuration.Refresh to force a reload; cleared after each load and each successful
    ''' save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#Region "Instantiation methods"
    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub
#End Region


#Region "Data fetch and application"

    Private Sub LoadScreenData()
      Dim f = _cfg.Fields

      ' Without an ID there is nothing to fetch, so the cache is cleared and the fields stay
      ' blank.
      If f.AddressID.HasValue Then
        Dim AddressCI = APSV.DataLayer.Address.Get(f.AddressID)
        ' A failed fetch throws, and so does a result that is not exactly one row.
        ' Configuration.Refresh catches ScreenDataException and aborts the screen.
        If Not AddressCI.Success Then Throw New ScreenDataException(AddressCI)
        If Not AddressCI.IsSingleRow Then Throw New ScreenDataException(AddressCI, True)
        SCREENDATA.CacheItem = AddressCI
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End Sub

    Public Sub RefreshControls()
      Dim f = _cfg.Fields

      WFSV.IsSuppressEvents = True

      ' First load only. AddressID is reset along with the fields and then replaced from
      ' SpawnParameters, which may hold no value when opened without an address.
      If Not _cfg.IsInitialised Then
        ' Applies to load from search screen Only
        f.AddressID = Nothing
        f.PostcodeUrl = Nothing
        f.Address1TextBox.Value = Nothing
        f.Address2TextBox.Value = Nothing
        f.Address3TextBox.Value = Nothing
        f.CountyTextBox.Value = Nothing
        f.PostCodeTextBox.Value = Nothing
        f.TownTextBox.Value = Nothing
        ' end of load from search screen
        f.AddressID = _cfg.SpawnParameters.AddressID
      End If

      LoadScreenData()

      ' Events are re-enabled before the early exit so they are not left suppressed.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' Each column is copied only when an ID exists. GetSingleValue reads the single row that
      ' LoadScreenData checked.
      If f.AddressID.HasValue Then f.PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.POSTCODEURL)
      If f.AddressID.HasValue Then f.Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1)
      If f.AddressID.HasValue Then f.Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2)
      If f.AddressID.HasValue Then f.Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3)
      If f.AddressID.HasValue Then f.CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.COUNTY)
      If f.AddressID.HasValue Then f.PostCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE)
      If f.AddressID.HasValue Then f.TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.TOWN)

      ' Re-enabled only after every assignment, so the TextChanged handlers do not fire for loaded
      ' values.
      WFSV.IsSuppressEvents = False
      Me.IsDirty = False

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region "Save Method"
    Public Function Main_PreSave() As Boolean
      Dim f = _cfg.Fields

      Dim failList As New List(Of String)

      If failList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, failList), False)
      Return failList.Count = 0
    End Function
    Public Function Main_Save() As Boolean
      Dim f = _cfg.Fields
      ' AddressID is passed as it stands, so it has no value for an address opened without one.
      Dim Result = APSV.DataLayer.Address.Save(f.Address1TextBox.Value,
f.Address2TextBox.Value,
f.Address3TextBox.Value,
f.AddressID,
f.CountyTextBox.Value,
f.PostCodeTextBox.Value,
f.TownTextBox.Value
 )

      If Result.Success Then
        ' The returned value becomes AddressID, so later loads and deletes use the saved row's ID.
        f.AddressID = Result.ReturnValue
        Me.IsDirty = False
      Else
        ' Only non-validation failures are logged, but every failure shows its user message.
        If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
        MessageBoxHelper.ShowOK(Result.UserErrorMessage())
      End If

      ' Recorded on the configuration after both successful and failed saves.
      _cfg.HasRowVersionValidation = Result.HasRowVersionValidation

      Return Result.Success
    End Function

    ''' <summary>
    ''' Returns True silently on success; on failure it logs non-validation errors and shows the
    ''' user message.
    ''' </summary>
    Public Function Delete() As Boolean
      Dim cacheItem = APSV.DataLayer.Address.Delete(_cfg.Fields.AddressID)
      If cacheItem.Success Then Return True
      If cacheItem.IsNotValidation Then My.Forms.MainForm.LogScreenProcResultError(cacheItem)
      MessageBoxHelper.ShowOK(cacheItem.UserErrorMessage())
      Return False
    End Function
#End Region

  End Class
End Namespace
