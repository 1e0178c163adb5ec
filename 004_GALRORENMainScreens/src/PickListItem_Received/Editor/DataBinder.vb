' Moves the editor's record between the cached screen data and the fields, and saves it through
' the data layer. RefreshControls clears the fields on first load, then fills the pick list ID and
' location name. Main_Save runs the receive procedure and stores the returned item ID. IsDirty
' tracks unsaved edits between a load and a save, and both of them clear it.
Imports GALROREN.Common.Helpers

Namespace PickListItem_Received.Editor

  Public Class DataBinder

#Region " Declarations "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

#End Region

#Region " Controls "

    Private Sub LoadScreenData()

    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields

        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        ' Suppression is lifted in Finally and on the early abort exit, so a failure while loading
        ' cannot leave events switched off.
        Try

        ' Default values for new record.
        If Not _cfg.IsInitialised Then
          .PickListID = Nothing
          .PickListItemID = Nothing
          .ItemStockLocationNameTextBox.Value = Nothing
        End If

        ' Get the data that forms the basis of the screen.
        LoadScreenData()

        If _cfg.IsAbortAndClose Then
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Populate controls.
        If .PickListItemID.HasValue = True Then
          ' With an existing item, the pick list ID comes from the cached row rather than the
          ' spawn parameters.
          .PickListID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.PickListItem.Fields.PICKLISTID, True)
        End If

        ' Example: on first load or after a save reset, IsInitialised is False and the item ID was
        ' just cleared above, so the pick list ID comes from SpawnParameters.
        If (Not .PickListItemID.HasValue) AndAlso (Not _cfg.IsInitialised) Then
          .PickListID = _cfg.SpawnParameters.PickListID
        End If

        If .PickListItemID.HasValue = True Then
          .ItemStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.PickListItem.Fields.ITEMSTOCKLOCATIONNAME, True)
        End If

        Finally
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        End Try

        ' Cleared after loading, so the loaded values do not count as unsaved edits.
        Me.IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim errorMessages As New List(Of String)

        ' Report error message
        If errorMessages.Count > 0 Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
        End If

        ' Return whether valid.
        Return errorMessages.Count = 0

      End With

    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim pr As Common.DAL.Framework.ProcResult
        ' A Nothing item ID is passed as is for a new item. On success the return value becomes
        ' the item ID, which GetState then reads as Edit.
        pr = APSV.DataLayer.PickListItem_Received.Execute(.ItemStockLocationNameTextBox.Value, .PickListItemID, False, .PickListID)

        If pr.Success Then
          .PickListItemID = pr.ReturnValue
          Me.IsDirty = False
        Else
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Stored whether or not the save succeeded.
        _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
        Return pr.Success

      End With

    End Function

#End Region

  End Class

End Namespace
