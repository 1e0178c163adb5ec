' Carries two spawn flags for the stock location list screen through the ISpawnParameters
' interface.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Main.Screens.Shared.Filter.ControlHelpers
Imports GALROREN.Common.Interfaces.BaseForms

Namespace StockLocation_StockLocation.List
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region "Constructor"

        ''' <summary>
        ''' A new instance reports that neither spawn call value is present, so both flags stay
        ''' False until a caller sets them.
        ''' </summary>
        Public Sub New()

            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False

        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

    End Class

End Namespace
