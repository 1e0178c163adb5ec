' Moves data between the editor's controls and the data layer. RefreshControls fills Fields from
' the module-level cache item or the spawn parameters. Main_PreSave gates a save, and Main_Save
' writes the values and stores the returned ID. IsDirty is cleared after every refresh and every
' successful save.
Imports RalnoRo.WinForms.Helpers, RalnoRo.WinForms.Settings, GALROREN.Common.Helpers

Namespace PickListItem.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            IsDirty = False

        End Sub

        Private Sub LoadScreenData()
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                ' On first load both IDs are cleared, which makes the checks below take the
                ' new-item path. Once initialised, a PickListItemID set by an earlier save is kept
                ' and its values are reloaded from the cache.
                If Not _cfg.IsInitialised Then
                    .PickListID = Nothing
                    .PickListItemID = Nothing

                    .ItemStockLocationNameTextBox.Value = Nothing

                End If

                LoadScreenData()
                ' Event suppression is turned off before leaving early so the controls do not stay
                ' silenced.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Existing item: the parent list ID comes from the cached row rather than from the
                ' spawn parameters.
                If .PickListItemID IsNot Nothing Then .PickListID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.PickListItem.Fields.PICKLISTID, True)

                If .PickListItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .PickListID = _cfg.SpawnParameters.PickListID
                End If

                If .PickListItemID IsNot Nothing Then .ItemStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.PickListItem.Fields.ITEMSTOCKLOCATIONNAME, True)

                WFSV.IsSuppressEvents = False
                ' Loading values is not a user change, so the screen starts clean.
                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Function Main_PreSave() As Boolean
            With _cfg.Fields

                Dim errorMessages As New List(Of String)

                If errorMessages.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errorMessages), False)

                Return errorMessages.Count = 0

            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

                procResult = APSV.DataLayer.PickListItem.Save(.PickListID, .PickListItemID, CStr(.ItemStockLocationNameTextBox.Value))

                If procResult.Success Then
                    ' Storing the returned ID means a later save passes it instead of Nothing, and
                    ' a later refresh takes the existing-item path.
                    .PickListItemID = procResult.ReturnValue
                    IsDirty = False
                Else
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\DataBinder.vb", "Main_Save")

                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
                End If

                ' Copied on success and on failure alike.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success
            End With
        End Function

    End Class

End Namespace
