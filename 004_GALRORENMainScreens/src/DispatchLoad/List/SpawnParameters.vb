' Holds the two ISpawnParameters flags for the dispatch-load list screen. Both flags stay False
' after construction until a caller sets them.
Imports GALROREN.Common.DAL.Framework

Namespace DispatchLoad.List
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags are set explicitly, so a new instance reports no spawn call value.
        ''' </summary>
        Public Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
        End Sub

#Region "ISpawnParameters Implementation"

#Region "Properties"
        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#End Region

    End Class

End Namespace
