' Carries the ID values supplied when the editor is opened and records whether any of them was
' given.
Imports RalnoRo.WinForms.Interfaces

Namespace DispatchOrderAssetType.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Sub New()
        End Sub

        Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Not set anywhere in this class, so it stays False unless a caller assigns it.
        ''' </summary>
        Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _DispatchOrderAssetTypeID As Integer? = Nothing
        Public Property DispatchOrderAssetTypeID As Integer?
            Get
                Return _DispatchOrderAssetTypeID
            End Get
            Set(value As Integer?)
                _DispatchOrderAssetTypeID = value
                ' Any non-Nothing value sets HasSpawnCallValue to True, and setting Nothing later
                ' does not reset it: DispatchOrderAssetTypeID = 7 followed by Nothing still
                ' reports True.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _DispatchOrderID As Integer? = Nothing
        Public Property DispatchOrderID As Integer?
            Get
                Return _DispatchOrderID
            End Get
            Set(value As Integer?)
                _DispatchOrderID = value
                ' Same rule as above, so supplying either ID raises the one shared flag.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property


    End Class
End Namespace
