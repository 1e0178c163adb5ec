' Carries the two spawn flags that ISpawnParameters requires, and both start as False.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_ProcessingReport.Details

''' <summary>
''' The constructor never sets either flag to True, so a caller has to assign True after it creates
''' an instance.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

    ' Public properties...
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Sub New()

        ' Reset flags (both default to False).
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False

    End Sub

End Class

End Namespace
