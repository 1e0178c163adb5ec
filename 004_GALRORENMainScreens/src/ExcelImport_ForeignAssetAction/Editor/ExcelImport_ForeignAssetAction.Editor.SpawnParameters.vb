' Carries the values passed when this screen is opened, and flags when a spawn value is present.
Namespace ExcelImport_ForeignAssetAction.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _clientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _clientID
            End Get
            Set(value As Integer?)
                _clientID = value
                ' Only a non-null ClientID sets HasSpawnCallValue. Assigning Nothing afterwards
                ' leaves the flag as it was.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#Region "Constructors"
#End Region
    End Class
End Namespace
