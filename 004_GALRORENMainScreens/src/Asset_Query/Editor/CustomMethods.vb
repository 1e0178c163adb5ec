' Holds the screen's custom hooks: wiring Enter in the search box, and turning search text into an
' asset. The search resolves an asset ID in one of three ways: from a single match, by clearing it
' when nothing matches, or by letting the user pick from a selector. It then reloads and colours
' the fields through BusinessLogic. The result objects it returns tell BusinessLogic whether to
' abort, show a message or carry on.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports WinForms = RalnoRo.WinForms
Imports APSV_DataLayer = GALROREN.Common.Helpers.APSV.DataLayer
Imports DataLayer = GALROREN.Common.DAL

Imports GALROREN.Common.Structures

Namespace Asset_Query.Editor
Public Class CustomMethods
    Inherits WinForms.Base.CustomMethods

#Region " Private Members "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

    Friend Sub New(config As Configuration)
        MyBase.New()

        _cfg = config
    End Sub

#End Region

    Friend Function PostInitialise() As ICustomMethodResult

        With _cfg.Fields
            ' Removing before adding keeps one subscription if PostInitialise runs more than once;
            ' RemoveHandler on an unattached handler does nothing.
            RemoveHandler .SearchTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.SearchTextBox_Validated
            AddHandler .SearchTextBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.SearchTextBox_Validated
        End With

        Return New CustomMethodSuccess
    End Function

    Friend Function SearchTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            If .SearchTextBox.Value IsNot Nothing Then
                ' Captured before the search box is cleared below, so the "not an Asset" message
                ' can still quote what was typed.
                Dim searchText = CStr(.SearchTextBox.Value)


                Dim simpleSearchInfo = APSV_DataLayer.Asset_SimpleSearch.[Get](
                    CStr(.SearchTextBox.Value)
                )

                If Not simpleSearchInfo.Success Then
                    ' A failed lookup is passed back as an error result for the caller to act on.
                    Return New CustomMethodError(simpleSearchInfo)
                End If

                If simpleSearchInfo.IsSingleRow Then
                    .AssetID = simpleSearchInfo.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_SimpleSearch.Fields.ASSETID)

                ElseIf simpleSearchInfo.IsEmpty Then
                    ' no records: cleared so the "is not an Asset" message below follows. A cancelled
                    ' selector or an empty box keeps the asset on screen.
                    .AssetID = Nothing
                Else
                    ' Several matches: the selector opens pre-filtered with the search text and
                    ' the user picks one.
                    Dim screenSearchResult As ScreenResult = App.MainForm.OpenDialog(
                        GetType(Asset.Selector.Configuration),
                        New Asset.Selector.SpawnParameters With {.Search = CStr(_cfg.Fields.SearchTextBox.Value)})

                    Dim foundFields As Asset.Selector.Fields = DirectCast(screenSearchResult.Fields, Asset.Selector.Fields)

                    If screenSearchResult.Result <> DialogResult.Cancel Then

                        .AssetID = foundFields.AssetID
                    Else
                        ' Returns before the box is cleared and fields are reloaded, so the asset
                        ' already shown stays on screen.
                        Return New CustomMethodCancel
                    End If

                End If

                ' Clearing the box and reloading fields happens for both the found and the
                ' not-found cases.
                .SearchTextBox.Value = Nothing
                _cfg.SelectInitialControl()

                _cfg.BusinessLogic.AssetID_TextChanged(sender, e)
                _cfg.BusinessLogic.ApplyTrafficLight()

                ' Reached with no ID only when the search returned no rows.
                If Not .AssetID.HasValue Then
                    Dim newMessage = String.Format("'{0}' is not an Asset", searchText)
                    Return New CustomMethodValidation(newMessage)
                End If
            End If
        End With

        Return New CustomMethodSuccess
    End Function

End Class
End Namespace
