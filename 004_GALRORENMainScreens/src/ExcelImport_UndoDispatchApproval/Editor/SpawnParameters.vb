' Carries the values passed in when this screen is opened from another screen. Setting a dispatch
' order ID that has a value also turns on HasSpawnCallValue.
Namespace ExcelImport_UndoDispatchApproval.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _DispatchOrderID As Integer? = Nothing
        Public Property DispatchOrderID As Integer?
            Get
                Return _DispatchOrderID
            End Get
            Set(value As Integer?)
                _DispatchOrderID = value
                ' The flag is only ever switched on here. Assigning Nothing later clears the ID
                ' but leaves HasSpawnCallValue True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class


End Namespace
