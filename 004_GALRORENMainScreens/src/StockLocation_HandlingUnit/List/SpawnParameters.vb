' Holds two independent Boolean flags for the handling-unit list screen through the
' ISpawnParameters interface, each kept in its own backing field.
Imports GALROREN.Common

Namespace StockLocation_HandlingUnit.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Both flags start False, so a new instance carries neither a spawn call value nor a
    ''' visible-filter one until a caller sets them.
    ''' </summary>
    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

    Private _HasSpawnCallValue As Boolean
    Public Property HasSpawnCallValue As Boolean _
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Set(value As Boolean)
            _HasSpawnCallValue = value
        End Set
        Get
            Return _HasSpawnCallValue
        End Get
    End Property

    Private _HasVisibleFilterSpawnCallValue As Boolean
    ''' <summary>
    ''' Setting this flag leaves HasSpawnCallValue unchanged, and setting that flag leaves this one
    ''' unchanged.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
    End Property

End Class
End Namespace
