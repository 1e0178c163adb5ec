' Describes a navigation target: a configuration type, its spawn parameters, and whether it opens
' as a dialog, which defaults to false.
Imports RalnoRo.WinForms.Interfaces

Namespace Models
Public Class NavigationItem

    Public Sub New()
        Me.IsDialog = False
    End Sub

    Public Property ConfigurationType() As Type
    Public Property SpawnParameters() As ISpawnParameters


    Public Property IsDialog() As Boolean

End Class

End Namespace
