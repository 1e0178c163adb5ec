' Supplies sales order editor event handlers that use the configuration passed at construction to
' reach its business logic.
Namespace SalesOrder.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function ConsignmentClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        ' A consignment client change only refreshes business logic state; the handler then always
        ' reports success.
        _cfg.BusinessLogic.RefreshState()
        Return New Common.Structures.CustomMethodSuccess()
    End Function

End Class
End Namespace
