' Carries the contract ID the editor is opened for.
Namespace ServiceItem_Copy.Editor

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ServiceContractID As Integer? = Nothing
        ''' <summary>
        ''' A non-Nothing value also sets HasSpawnCallValue, and setting Nothing afterwards leaves
        ''' it True. DataBinder reads this ID only on the first refresh.
        ''' </summary>
        Public Property ServiceContractID As Integer?
            Get
                Return _ServiceContractID
            End Get
            Set
                _ServiceContractID = Value
                If Value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
