Namespace DBUserRoleSecurity.List

''' <summary>
''' No spawn value properties are declared here, so nothing in this class sets either flag to True.
''' </summary>
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "ISpawnParameters Interface"

    Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue


    Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        'Set All Enablers to False - We Set to True When Setting a Value.
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False

    End Sub


End Class

End Namespace
