Namespace Config.Editor

''' <summary>
''' The options editor is opened from the Tools menu with nothing to pass, so neither flag is ever
''' set. Written after Manufacturer.List's spawn parameters.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

End Namespace
