Namespace DBUserRoleSecurity.List

    ''' <summary>
    ''' Wires the grid's edit button and double click to BusinessLogic. Written after
    ''' RemoteServer.List's controller.
    ''' </summary>
    Public Class Controller

        Sub New(config As Configuration)
            With config
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            End With
        End Sub

    End Class

End Namespace
