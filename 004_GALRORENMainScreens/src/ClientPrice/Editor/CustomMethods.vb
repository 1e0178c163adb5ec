' Handles a selection change on the invoice line type combo box by setting the asset type combo
' box when the chosen row is flagged, then returns a success result.
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures

Namespace ClientPrice.Editor

    Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function InvoiceLineTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                ' Reads the Boolean ISCAPSREPLACED column of the selected row. When it is true,
                ' the asset type is set to 1; when it is false, the current asset type is left as
                ' it is.
                If .InvoiceLineTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.InvoiceLineType_SimpleList.Fields.ISCAPSREPLACED) Then
                    .AssetTypeIDComboBox.SelectedValue = 1
                End If
            End With

            Return New CustomMethodSuccess

        End Function

    End Class


End Namespace
