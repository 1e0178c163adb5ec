' Carries the key a caller opens the editor with, and RefreshControls copies DBUserID into the
' screen fields on first load.
Imports RalnoRo.WinForms.Interfaces

Namespace DBUser_Options.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

#Region "Class Properties"

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region "Spawn Parameters"

        Private _DBUserID As Integer? = Nothing
        Public Property DBUserID As Integer?
            Get
                Return _DBUserID
            End Get
            Set(value As Integer?)
                _DBUserID = value
                ' HasSpawnCallValue only ever turns True here, so assigning Nothing later keeps
                ' the old flag.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
