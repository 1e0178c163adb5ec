' Moves conveyor lane data between the data layer and the editor's controls. RefreshControls
' resets the controls on first load and takes the lane ID from the spawn parameters. It then loads
' the row into SCREENDATA through LoadScreenData and copies its values into the check boxes and
' the lane number box, with events suppressed. Main_PreSave and Main_Save form the save path: the
' save sends the ID and check box states and keeps the returned ID. IsDirty is cleared after a
' load or a successful save, and Configuration.Refresh reads it to decide whether to reload.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace ConveyorLane.Editor
Public Class DataBinder
    ''' <summary>
    ''' The shared configuration gives access to Fields, SpawnParameters and the abort flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)

        _cfg = configuration
        IsDirty = False

    End Sub

    ''' <summary>
    ''' With an ID, the lane row must be fetched successfully and come back as exactly one row,
    ''' otherwise a ScreenDataException is thrown, with different flags for a failure and for a
    ''' row-count mismatch. Without an ID, SCREENDATA is cleared so the screen works on a new
    ''' record.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .ConveyorLaneID.HasValue Then
                Dim cacheItem As DAL.Framework.CacheItem
                cacheItem = APSV.DataLayer.ConveyorLane.Get(.ConveyorLaneID)
                If Not cacheItem.Success Then Throw New Structures.ScreenDataException(cacheItem, False, False)
                If Not cacheItem.IsSingleRow Then Throw New Structures.ScreenDataException(cacheItem, True, False)
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields
            ' Suppressing events stops the check box assignments below from firing the
            ' ToggleStateChanged handlers the Controller attached.
            WFSV.IsSuppressEvents = True

            ' Only the first load after a spawn blanks every control and takes the lane ID from
            ' the spawn parameters. Later reloads keep the current ID, which Main_Save may have
            ' replaced.
            If Not _cfg.IsInitialised Then
                .ConveyorLaneID = Nothing
                .IsTHN = False
                .IsDisposalCheckBox.IsChecked = False
                .IsErrorCheckBox.IsChecked = False
                .IsForeignAssetOrUnknownCheckBox.IsChecked = False
                .IsOtherOutputCheckBox.IsChecked = False
                .IsOtherOwnerCheckBox.IsChecked = False
                .IsQuarantineOrStorageCheckBox.IsChecked = False
                .IsTriageRefubishmentCheckBox.IsChecked = False
                .IsUnknownOwnerCheckBox.IsChecked = False
                .IsWorkReqAtCheckInCheckBox.IsChecked = False
                .LaneNoTextBox.Value = Nothing

                .ConveyorLaneID = _cfg.SpawnParameters.ConveyorLaneID
            End If

            LoadScreenData()

            ' Re-enables events before leaving so an abort does not leave them suppressed.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If
            If .ConveyorLaneID IsNot Nothing Then
                ' IsTHN has no control of its own and is kept on Fields from the loaded row.
                .IsTHN = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISTHN, True)
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsDisposalCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISDISPOSAL, True)
            End If
            ' For a new lane the reset branch above has already cleared each box, so these blocks
            ' repeat that on first load and leave the user's ticks alone on later reloads.
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsDisposalCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsErrorCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISERROR, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsErrorCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsForeignAssetOrUnknownCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISFOREIGNASSETORUNKNOWN, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsForeignAssetOrUnknownCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsOtherOutputCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISOTHEROUTPUT, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsOtherOutputCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsOtherOwnerCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISOTHEROWNER, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsOtherOwnerCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsQuarantineOrStorageCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISQUARANTINEORSTORAGE, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsQuarantineOrStorageCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsTriageRefubishmentCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISTRIAGEREFUBISHMENT, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsTriageRefubishmentCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsUnknownOwnerCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISUNKNOWNOWNER, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsUnknownOwnerCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                .IsWorkReqAtCheckInCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ConveyorLane.Fields.ISWORKREQATCHECKIN, True)
            End If
            If .ConveyorLaneID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .IsWorkReqAtCheckInCheckBox.IsChecked = False
                End If
            End If
            If .ConveyorLaneID IsNot Nothing Then
                ' The lane number is filled only from a loaded row; for a new lane it stays
                ' Nothing from the first-load reset.
                .LaneNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ConveyorLane.Fields.LANENO, True)
            End If

            WFSV.IsSuppressEvents = False
            ' With IsDirty cleared, Configuration.Refresh will not reload again until IsDirty is
            ' set or SCREENDATA becomes invalid.
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

        'nothing to do here

    End Sub

    Public Function GetScreenSubTitle() As String
        With _cfg.Fields
            ' The header subtitle is the current lane number value converted to text.
            Return .LaneNoTextBox.Value
        End With
    End Function

    ''' <summary>
    ''' Validation messages are gathered into a list. If any exist, they are shown in one OK box
    ''' separated by line breaks and False blocks the save; an empty list returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim messages As List(Of String)
            messages = New List(Of String)

            If messages.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)

            Return (messages.Count = 0)

        End With

    End Function

    Public Property IsDirty As Boolean = False

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim procResult As DAL.Framework.ProcResult
            ' The nine check box states go to the data layer with the lane ID, which is Nothing
            ' for a new lane; .Value reads each nullable IsChecked.
            procResult = APSV.DataLayer.ConveyorLane.Save(.ConveyorLaneID, .IsErrorCheckBox.IsChecked.Value, .IsOtherOutputCheckBox.IsChecked.Value, .IsOtherOwnerCheckBox.IsChecked.Value, .IsWorkReqAtCheckInCheckBox.IsChecked.Value, .IsUnknownOwnerCheckBox.IsChecked.Value, .IsDisposalCheckBox.IsChecked.Value, .IsForeignAssetOrUnknownCheckBox.IsChecked.Value, .IsQuarantineOrStorageCheckBox.IsChecked.Value, .IsTriageRefubishmentCheckBox.IsChecked.Value)
            If procResult.Success Then
                ' Keeping the returned ID means a second save updates the same lane instead of
                ' adding another.
                .ConveyorLaneID = procResult.ReturnValue
                Me.IsDirty = False
            Else
                ' Validation failures are only shown to the user; other failures are also logged
                ' before the message.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success

        End With

    End Function

End Class
End Namespace
