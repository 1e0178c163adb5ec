' Carries two Boolean flags about how a screen is spawned, exposed through ISpawnParameters. Both
' start False and are plain read/write values, with no checks or side effects.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_Report.Details
    Public Class SpawnParameters
        Implements ISpawnParameters

        Private _HasSpawnCallValue As Boolean
        Private _HasVisibleFilterSpawnCallValue As Boolean

        Public Sub New()
            ' Both flags are set through the properties rather than the fields, so any logic later
            ' put in the setters also runs at construction.
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue() As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

    End Class

End Namespace
