' Implements the spawn-parameter interface as two Boolean flags, each stored in its own private
' field and read or written with plain get and set. No other state or checks are kept.
Namespace FailureCategory.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Both flags start as False, which matches the Boolean default. Callers must set them after
    ''' construction to signal a spawn call or a visible-filter spawn call.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub

    Private _HasSpawnCallValue As Boolean
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property

    Private _HasVisibleFilterSpawnCallValue As Boolean
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property
End Class
End Namespace
