' Screen-specific hooks. PostInitialise wires Enter-key behaviour for the two text boxes.
' Main_Save performs the completion through the data layer and reports the outcome as an
' ICustomMethodResult, which BusinessLogic and Configuration inspect.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_Complete.Editor

Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)

        _cfg = config

    End Sub

    Friend Function PostInitialise() As ICustomMethodResult

        With _cfg.Fields
            ' Removing before adding keeps a single handler when PostInitialise runs again after a
            ' reset. Enter in the cage box moves to the next control, and Enter in the layer box
            ' tries to save.
            RemoveHandler .StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
            AddHandler .StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
            RemoveHandler .StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
            AddHandler .StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
        End With
        Return New CustomMethodSuccess()

    End Function

    Friend Function Main_Save() As ICustomMethodResult

        Dim result As ICustomMethodResult

        With _cfg.Fields
            ' Both names are passed as strings; a failed ProcResult is wrapped in a
            ' CustomMethodError for the caller to report.
            Dim procResult As ProcResult = APSV.DataLayer.StockLocation_CompleteStockLayer.Execute(False, CStr(.StockCageStockLocationNameTextBox.Value), CStr(.StockLayerStockLocationNameTextBox.Value))
            If Not procResult.Success Then
                result = New CustomMethodError(procResult)
            Else
                ' For example, cage C01 and layer 3 produce the message 'C01 - L3' has been marked
                ' as complete.
                MessageBoxHelper.ShowOK(String.Format("'{0} - L{1}' has been marked as complete", .StockCageStockLocationNameTextBox.Value, .StockLayerStockLocationNameTextBox.Value), False)
                result = New CustomMethodSuccess()
            End If
        End With

        Return result

    End Function

    ''' <summary>
    ''' Clicks Save only when there are edits; PerformClick still goes through the permission and
    ''' PreSave checks in MainSaveButton_Click.
    ''' </summary>
    Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)

        With _cfg.Fields
            If _cfg.DataBinder.IsDirty Then
                .MainSaveButton.ButtonControl.PerformClick()
            End If
        End With

    End Sub

End Class

End Namespace
