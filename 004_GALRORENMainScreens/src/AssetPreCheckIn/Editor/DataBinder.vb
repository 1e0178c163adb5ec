' Moves data between the stored asset pre-check-in record and the screen's controls.
' RefreshControls loads the record into the SCREENDATA module through LoadScreenData, then fills
' the controls from that cache with event suppression on, and clears IsDirty. Main_Save sends the
' control values to the save procedure and writes the returned ID back into Fields. Throughout, a
' Nothing Fields.AssetPreCheckInID means a new record and a set one means editing.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework

Namespace AssetPreCheckIn.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fills SCREENDATA.CacheItem for the current ID, or sets it to Nothing when there is no
        ''' ID; a failed fetch and a fetch that does not return a single row both throw
        ''' ScreenDataException, with different flags so the two cases can be told apart.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .AssetPreCheckInID IsNot Nothing Then
                    Dim s As Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn.Get(.AssetPreCheckInID)
                    If Not s.Success Then
                        Throw New Structures.ScreenDataException(s, False, False)
                    ElseIf Not s.IsSingleRow Then
                        Throw New Structures.ScreenDataException(s, True, False)
                    End If
                    SCREENDATA.CacheItem = s
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()  'Fill all controls with form data
            With _cfg.Fields
                ' Suppression is switched on for the whole fill and turned off again on the normal
                ' exit; the early abort return resets it too, so any new exit point must do the
                ' same.
                WFSV.IsSuppressEvents = True

                ' On first load the controls are cleared and the ID comes from the spawn
                ' parameters; on later refreshes the current ID is kept, so a record just saved
                ' here is reloaded by its new ID.
                If Not _cfg.IsInitialised Then
                    .AssetPreCheckInID = Nothing

                    .ConsignmentClientID = Nothing

                    .ReturnReasonIDComboBox.SelectedValue = Nothing

                    .TrackingCodeTextBox.Value = Nothing

                    .ConsignmentClientNameTextBox.Value = Nothing

                    .AssetPreCheckInID = _cfg.SpawnParameters.AssetPreCheckInID
                End If

                LoadScreenData()

                ' When the configuration is marked to abort, the controls are left unfilled.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'layer 1 fields-----------------------------------------------------------

                If .AssetPreCheckInID IsNot Nothing Then
                    .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.AssetPreCheckIn.Fields.CONSIGNMENTCLIENTID, True)
                End If

                ' For a new record the client comes from the spawn parameters only on first load;
                ' on later refreshes without an ID, the ConsignmentClientID already in Fields is
                ' kept.
                If (.AssetPreCheckInID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then
                    .ConsignmentClientID = _cfg.SpawnParameters.ConsignmentClientID
                End If

                ' The argument is True when adding a record, so which return-reason list is
                ' fetched depends on add versus edit mode.
                SCREENDATA.ReturnReasonIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ReturnReason.Get((.AssetPreCheckInID Is Nothing))

                If Not SCREENDATA.ReturnReasonIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ReturnReasonIDComboBox_CACHEITEM, False, False)
                .ReturnReasonIDComboBox.Initialize(SCREENDATA.ReturnReasonIDComboBox_CACHEITEM.Data, Silos.ReturnReason.Fields.RETURNREASONID, Silos.ReturnReason.Fields.RETURNREASONNAME)

                ' The selection is set only after Initialize has bound the freshly fetched list.
                If .AssetPreCheckInID IsNot Nothing Then .ReturnReasonIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.AssetPreCheckIn.Fields.RETURNREASONID, True)

                If .AssetPreCheckInID IsNot Nothing Then .TrackingCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.AssetPreCheckIn.Fields.TRACKINGCODE, True)

                If .AssetPreCheckInID IsNot Nothing Then .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.AssetPreCheckIn.Fields.CONSIGNMENTCLIENTNAME, True)

                ' For a new record there is no cached row to read the name from, so it is looked
                ' up separately by ConsignmentClientID; with no client ID the box keeps its
                ' current value.
                If .AssetPreCheckInID Is Nothing Then
                    If .ConsignmentClientID IsNot Nothing Then .ConsignmentClientNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.Client.Get(.ConsignmentClientID).GetSingleValue(Of String)(Silos.Client.Fields.CLIENTNAME, True)
                End If

                WFSV.IsSuppressEvents = False

                ' Filling the controls does not count as an edit, so the flag is reset only after
                ' every value is in place.
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues() 'clear all controls

        End Sub

        ''' <summary>
        ''' Collects validation messages, shows them one per line in a single message box, and
        ''' returns True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            Dim f As Fields = _cfg.Fields

            Dim errors As New List(Of String)

            If errors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errors), False)
            End If

            Return errors.Count = 0

        End Function

        ''' <summary>
        ''' Passes the current ID, which is Nothing for a new record, with the control values to the
        ''' save procedure. On success the returned value becomes the ID for later saves and
        ''' refreshes, and IsDirty is cleared. On failure only non-validation errors are logged, but
        ''' every failure shows the user message.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields
                Dim p As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn.Save(.AssetPreCheckInID, .ReturnReasonIDComboBox.SelectedValue, .TrackingCodeTextBox.Value, .ConsignmentClientID)

                If p.Success Then
                    .AssetPreCheckInID = p.ReturnValue
                    IsDirty = False
                    'if successful then save id
                Else
                    If p.IsNotValidation Then MainForm.LogScreenProcResultError(p)
                    MessageBoxHelper.ShowOK(p.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied whether or not the save succeeded, so the configuration reflects the last
                ' save attempt.
                _cfg.HasRowVersionValidation = p.HasRowVersionValidation

                Return p.Success
            End With

        End Function

        ''' <summary>
        ''' Set False by the constructor, RefreshControls and a successful Main_Save; nothing in
        ''' this class sets it True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

    End Class
End Namespace
