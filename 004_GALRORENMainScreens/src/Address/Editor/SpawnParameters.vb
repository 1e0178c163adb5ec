' Carries the address ID a caller passes when opening the editor, and flags that a spawn value was
' supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace Address.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ' Main calling tab spawn parameters
        Private _AddressID As Integer? = Nothing
        Public Property AddressID As Integer?
            Get
                Return _AddressID
            End Get
            Set(value As Integer?)
                _AddressID = value
                ' Only a non-null assignment sets the flag; assigning Nothing afterwards leaves
                ' HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
