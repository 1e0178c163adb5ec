' Carries the values passed in when the screen is spawned from elsewhere; giving ClientID a value
' also flags that a spawn call value exists.
Imports RalnoRo.WinForms.Interfaces


Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' The flag is only ever raised here: setting ClientID back to Nothing leaves
                ' HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property


    End Class

End Namespace
