Namespace RemoteServer.List

    ''' <summary>
    ''' Wires Add, the grid's edit button and double click to BusinessLogic. Written after
    ''' EventLog.List's controller.
    ''' </summary>
    Public Class Controller

        Sub New(config As Configuration)
            With config
                AddHandler .Fields.AddRemoteServerButton.Click, AddressOf .BusinessLogic.AddRemoteServerButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            End With
        End Sub

    End Class

End Namespace
