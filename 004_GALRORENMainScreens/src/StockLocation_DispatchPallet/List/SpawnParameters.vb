' Carries the two flags required by ISpawnParameters, both False unless a caller sets them. The
' class stores them and does nothing else.
Imports RalnoRo.WinForms.Interfaces

Namespace StockLocation_DispatchPallet.List
Public Class SpawnParameters
Implements ISpawnParameters
#Region "HasSpawnCallValue"
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
#End Region
#Region "HasVisibleFilterSpawnCallValue"
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region
End Class
End Namespace
