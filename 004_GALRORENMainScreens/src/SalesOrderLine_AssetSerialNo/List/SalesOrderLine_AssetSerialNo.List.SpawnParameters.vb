' Carries the two spawn flags read through ISpawnParameters; a new instance starts with both set
' to False until a caller changes them.
Namespace SalesOrderLine_AssetSerialNo.List
Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
