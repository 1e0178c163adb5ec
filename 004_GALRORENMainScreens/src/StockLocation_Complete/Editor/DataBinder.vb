' Holds the screen's dirty flag and moves data from SpawnParameters into the text boxes.
' BusinessLogic sets IsDirty on edits and reads it to decide whether Save is usable.
Imports RalnoRo.WinForms.Instances
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums

Namespace StockLocation_Complete.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

        _cfg = configuration

    End Sub

    ''' <summary>
    ''' On first load the boxes are cleared and then filled from SpawnParameters while
    ''' WFSV.IsSuppressEvents is set. IsDirty is cleared afterwards, so loading never counts as an
    ''' edit.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            WFSV.IsSuppressEvents = True

            If _cfg.IsInitialised = False Then
                .StockCageStockLocationNameTextBox.Value = Nothing
                .StockLayerStockLocationNameTextBox.Value = Nothing
            End If
            If _cfg.IsInitialised = False Then
                .StockCageStockLocationNameTextBox.Value = _cfg.SpawnParameters.StockCageStockLocationName
            End If
            If _cfg.IsInitialised = False Then
                .StockLayerStockLocationNameTextBox.Value = _cfg.SpawnParameters.StockLayerStockLocationName
            End If

            WFSV.IsSuppressEvents = False

            Me.IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Returns True only when no messages were collected; any collected messages are shown joined
    ''' by CRLF and the save does not go ahead.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim messages As New List(Of String)
            If messages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
            End If
            Return messages.Count = 0

        End With

    End Function

End Class

End Namespace
