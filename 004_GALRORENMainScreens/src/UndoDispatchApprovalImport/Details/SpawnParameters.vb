' Carries the values passed when the screen is spawned. Assigning a non-null DispatchOrderID also
' sets HasSpawnCallValue, so callers need to set only the ID.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Interfaces

Namespace UndoDispatchApprovalImport.Details

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _DispatchOrderID As Integer?
        Public Property DispatchOrderID As Integer?
            Get
                Return _DispatchOrderID
            End Get
            Set(value As Integer?)
                _DispatchOrderID = value
                ' Assigning Nothing never clears the flag, so once an ID has been given,
                ' HasSpawnCallValue stays True.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
