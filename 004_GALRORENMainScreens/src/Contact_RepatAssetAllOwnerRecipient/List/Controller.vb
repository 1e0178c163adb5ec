Namespace Contact_RepatAssetAllOwnerRecipient.List
    ''' <summary>
    ''' Holds no state; the constructor wires the grid's "Owner Details >>" button.
    ''' Written after DestructionPermit.List's controller (a list with one grid and no filters).
    ''' </summary>
    Public Class Controller

#Region "Constructor"
        Public Sub New(ByVal config As Configuration)
            AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
        End Sub
#End Region

#Region "Methods"

#End Region

    End Class
End Namespace
