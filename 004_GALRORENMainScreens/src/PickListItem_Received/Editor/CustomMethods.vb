' Wires the stock location text box so that pressing Enter clicks the Save button, but only while
' the data binder reports unsaved changes. PostInitialise attaches the handler.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls, GALROREN.Common.Structures

Namespace PickListItem_Received.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult

            With _cfg.Fields

                ' Removing before adding keeps a single handler even if PostInitialise runs more
                ' than once.
                RemoveHandler .ItemStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
                AddHandler .ItemStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick

            End With

            Return New CustomMethodSuccess()

        End Function

        Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
            With _cfg.Fields
                If _cfg.DataBinder.IsDirty Then .MainSaveButton.ButtonControl.PerformClick()
            End With
        End Sub
    End Class

End Namespace
