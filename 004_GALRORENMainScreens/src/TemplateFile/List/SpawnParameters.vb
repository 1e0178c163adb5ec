' Supplies the ISpawnParameters flags HasSpawnCallValue and HasVisibleFilterSpawnCallValue, both
' starting false until a caller sets them.
Imports RalnoRo.WinForms.Interfaces

Namespace TemplateFile.List
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

End Namespace
