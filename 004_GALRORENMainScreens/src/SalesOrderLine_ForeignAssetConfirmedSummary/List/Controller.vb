Namespace SalesOrderLine_ForeignAssetConfirmedSummary.List

    ''' <summary>
    ''' Wires the list's controls to its BusinessLogic handlers, once, from the constructor.
    ''' Written after SalesOrderLine_RepatSummary.List.
    ''' </summary>
    Public Class Controller

        Sub New(config As Configuration)

            With config

                AddHandler .Fields.ForeignAssetOriginatorClientEmailer_AllClientsButton.Click, AddressOf .BusinessLogic.ForeignAssetOriginatorClientEmailer_AllClientsButton_Click

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            End With

        End Sub

    End Class

End Namespace
