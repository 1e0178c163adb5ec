' Carries the values passed in when this editor is opened: an existing record ID to edit, or a
' client ID to use for a new record.
Imports RalnoRo.WinForms.Interfaces

Namespace AssetPreCheckIn.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _AssetPreCheckInID As Integer? = Nothing

        Public Property AssetPreCheckInID As Integer?
            Get
                Return _AssetPreCheckInID
            End Get
            Set(value As Integer?)
                ' Any non-Nothing value sets HasSpawnCallValue, but setting Nothing later does not
                ' clear it, so the flag shows that a value was supplied at some point.
                _AssetPreCheckInID = value
                If value IsNot Nothing Then Me.HasSpawnCallValue = True
            End Set
        End Property

        Private _ConsignmentClientID As Integer? = Nothing

        Public Property ConsignmentClientID As Integer?
            Get
                Return _ConsignmentClientID
            End Get
            Set(value As Integer?)
                _ConsignmentClientID = value
                If value IsNot Nothing Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
