' Moves data between the editor's fields and storage. RefreshControls fills the fields from the
' cached record or from the spawn parameters, Main_PreSave gates saving on validation messages,
' and Main_Save calls the PickListItem_Received procedure. IsDirty is set by BusinessLogic on text
' edits and cleared here after a load or a successful save.
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common

Namespace PickListItem_Unexpected.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        Private Sub LoadScreenData()

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Fields are assigned while events are suppressed, and IsDirty is reset at the
                ' end, so a load leaves the record clean. The early exit below also restores event
                ' suppression.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

                ' Before initialisation every field is cleared, so the first load has no
                ' PickListItemID and takes its values from SpawnParameters; IsUnexpected starts as
                ' False.
                If Not _cfg.IsInitialised Then

                    .IsUnexpected = False
                    .PickListID = Nothing
                    .PickListItemID = Nothing
                    .ItemStockLocationNameTextBox.Value = Nothing

                End If

                LoadScreenData()

                If _cfg.IsAbortAndClose Then
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' A saved item (PickListItemID set) reads IsUnexpected, PickListID and the
                ' location from SCREENDATA.CacheItem. Spawn parameters are used only for a new
                ' item on its first load.
                If .PickListItemID.HasValue Then

                    .IsUnexpected = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.PickListItem.Fields.ISUNEXPECTED, True)

                End If

                If Not .PickListItemID.HasValue AndAlso Not _cfg.IsInitialised Then

                    .IsUnexpected = _cfg.SpawnParameters.IsUnexpected

                End If


                If .PickListItemID.HasValue Then
                    .PickListID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.PickListItem.Fields.PICKLISTID, True)
                End If

                If Not .PickListItemID.HasValue AndAlso Not _cfg.IsInitialised Then
                    .PickListID = _cfg.SpawnParameters.PickListID
                End If


                If .PickListItemID.HasValue Then

                    .ItemStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.PickListItem.Fields.ITEMSTOCKLOCATIONNAME, True)

                End If


                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Function Main_PreSave() As Boolean

            Dim f = _cfg.Fields
            Dim validationMessages As New Generic.List(Of String)

            ' All messages are joined one per line into a single box; an empty list shows nothing
            ' and returns True.
            If validationMessages.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages), False)
            End If

            Return validationMessages.Count = 0

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields
                Dim result As ProcResult
                ' IsUnexpected.Value relies on RefreshControls having given IsUnexpected a value
                ' on first load.
                result = APSV.DataLayer.PickListItem_Received.Execute(.ItemStockLocationNameTextBox.Value, .PickListItemID, .IsUnexpected.Value, .PickListID)

                If result.Success Then
                    ' The returned value becomes PickListItemID, so a later GetState reports Edit
                    ' and RefreshState makes the text box read-only.
                    .PickListItemID = result.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Failures that are not validation failures are also logged; the user message
                    ' is shown for every failure.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\DataBinder.vb", "Main_Save")
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied on success and on failure alike.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success
            End With

        End Function

    End Class

End Namespace
