Namespace SalesOrderTransferLineImport.Details
''' <summary>
''' Exposes its values through the ISpawnParameters interface; in the shown code, only the
''' SalesOrderID setter changes either flag.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing here sets this flag, so it stays False unless outside code assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' The backing field lets the setter raise HasSpawnCallValue whenever it stores a value.
    ''' </summary>
    Private _SalesOrderID As Integer? = Nothing
    Public Property SalesOrderID() As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value
            ' Only a non-null value sets the flag, and setting Nothing later never clears it.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
