Imports RalnoRo.WinForms
Imports GALROREN.Common.Helpers

Namespace RemoteServer.Editor
''' <summary>
''' Loads the remote server row into the editor's controls and saves them through
''' RemoteServer.Save. Written after TemplateFile.Editor's binder.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' This class only ever clears the flag, after a full reload and after a successful save.
    ''' Configuration.Refresh reloads the controls whenever the flag is True, replacing what the
    ''' controls hold.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Server types are fetched on every call and before the row, so the combo list is filled for
    ''' both new and existing records. A row is accepted only when the fetch succeeded and returned
    ''' exactly one row. Any other result throws a ScreenDataException, which Configuration.Refresh
    ''' turns into an abort. With no ID the cached row is cleared, so SCREENDATA.IsValid returns
    ''' False.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            SCREENDATA.ServerTypeIDComboBox_CACHEITEM = APSV.DataLayer.RemoteServerType.Get()
            If Not SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.ServerTypeIDComboBox_CACHEITEM, False, False)
            If .RemoteServerID.HasValue Then
                Dim result As Common.DAL.Framework.CacheItem = APSV.DataLayer.RemoteServer.Get(.RemoteServerID)
                If Not result.Success Then
                    Throw New Common.Structures.ScreenDataException(result, False, False)
                ElseIf Not result.IsSingleRow Then
                    Throw New Common.Structures.ScreenDataException(result, True, False)
                Else
                    SCREENDATA.CacheItem = result
                End If
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' On the first load the ID comes from the spawn parameters and every control is blanked. On
    ''' later loads the current ID is kept, so once Main_Save assigns a new ID, the next refresh
    ''' reloads that saved row. Events are suppressed for the whole load.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            Settings.WFSV.IsSuppressEvents = True
            If _cfg.IsInitialised = False Then
                ' For example, when the editor is spawned with RemoteServerID 7, row 7 is loaded
                ' and shown. When it is spawned with Nothing, every control stays empty for a new
                ' record.
                .RemoteServerID = _cfg.SpawnParameters.RemoteServerID
                .ClientID = Nothing
                .ServerTypeIDComboBox.SelectedValue = Nothing
                .AdminNameTextBox.Value = Nothing
                .DisplayNameTextBox.Value = Nothing
                .ServerNameTextBox.Value = Nothing
                .PortTextBox.Value = Nothing
                .IsSecureCheckBox.IsChecked = False
                .UserNameTextBox.Value = Nothing
                .LoginPasswordTextBox.Value = Nothing
                .RootFolderTextBox.Value = Nothing
                .UNCFolderTextBox.Value = Nothing
                .EmailSignatureTextBox.Value = Nothing
            End If
            LoadScreenData()
            If _cfg.IsAbortAndClose Then
                Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If
            ' The list is rebound on every load and before SelectedValue is set below, so the
            ' stored server type ID has a matching item to select.
            .ServerTypeIDComboBox.Initialize(SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.RemoteServerType.Fields.SERVERTYPEID, Common.DAL.Silos.RemoteServerType.Fields.SERVERTYPENAME)
            ' Without an ID nothing is read from the cache, so on a later refresh of a new record
            ' the values already typed stay in the controls.
            If .RemoteServerID IsNot Nothing Then
                Dim data = SCREENDATA.CacheItem
                .ClientID = data.GetSingleValue(Of Integer?)(Common.DAL.Silos.RemoteServer.Fields.CLIENTID, True)
                .ServerTypeIDComboBox.SelectedValue = data.GetSingleValue(Of Integer?)(Common.DAL.Silos.RemoteServer.Fields.SERVERTYPEID, True)
                .AdminNameTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.ADMINNAME, True)
                .DisplayNameTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME, True)
                .ServerNameTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.SERVERNAME, True)
                .PortTextBox.Value = data.GetSingleValue(Of Integer?)(Common.DAL.Silos.RemoteServer.Fields.PORT, True)
                .IsSecureCheckBox.IsChecked = data.GetSingleValue(Of Boolean?)(Common.DAL.Silos.RemoteServer.Fields.ISSECURE, True)
                .UserNameTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.USERNAME, True)
                .LoginPasswordTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.LOGINPASSWORD, True)
                .RootFolderTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.ROOTFOLDER, True)
                .UNCFolderTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.UNCFOLDER, True)
                .EmailSignatureTextBox.Value = data.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.EMAILSIGNATURE, True)
            End If
            Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>The required fields, named as their labels, each with the screen's own message.</summary>
    Public Function Main_PreSave() As Boolean
        ' Every missing required field is collected rather than stopping at the first, and all of
        ' them are shown in one message, one per line. For example, with Server Type and Port
        ' empty the message has two lines and the method returns False. Text boxes are tested only
        ' for Nothing.
        With _cfg.Fields
            Dim missing As New List(Of String)
            If Not .ServerTypeIDComboBox.SelectedValue.HasValue Then missing.Add("'Server Type' must be entered")
            If .AdminNameTextBox.Value Is Nothing Then missing.Add("'Admin Name' must be entered")
            If .ServerNameTextBox.Value Is Nothing Then missing.Add("'Server Name' must be entered")
            If .PortTextBox.Value Is Nothing Then missing.Add("'Port' must be entered")
            If .UserNameTextBox.Value Is Nothing Then missing.Add("'User Name' must be entered")
            If missing.Count > 0 Then Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, missing), False)
            Return missing.Count = 0
        End With
    End Function

    ''' <summary>
    ''' An unset check box is sent as False through GetValueOrDefault, and ClientID goes back
    ''' exactly as it was loaded. On success the returned ID replaces RemoteServerID, so later saves
    ''' and refreshes use that row. On failure the user always sees the message, but only
    ''' non-validation failures are logged.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim result As Common.DAL.Framework.ProcResult = APSV.DataLayer.RemoteServer.Save(
                CStr(.AdminNameTextBox.Value), CStr(.DisplayNameTextBox.Value), CStr(.EmailSignatureTextBox.Value),
                .IsSecureCheckBox.IsChecked.GetValueOrDefault, CStr(.LoginPasswordTextBox.Value), CType(.PortTextBox.Value, Integer?),
                .RemoteServerID, CStr(.RootFolderTextBox.Value), CStr(.ServerNameTextBox.Value), .ServerTypeIDComboBox.SelectedValue,
                CStr(.UNCFolderTextBox.Value), CStr(.UserNameTextBox.Value), .ClientID)
            If result.Success Then
                .RemoteServerID = result.ReturnValue
                IsDirty = False
            Else
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' This is copied after both success and failure, so it reflects the latest save
            ' attempt.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

End Class
End Namespace
