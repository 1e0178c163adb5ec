' Carries the values one screen passes when it opens this one, through the ISpawnParameters
' interface. A fresh instance has both flags False and no DispatchLoadID. Assigning a
' DispatchLoadID that has a value also turns HasSpawnCallValue on.
Namespace StockLocation_AssignDispatchLoad.Details
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Privates"
        Private _HasSpawnCallValue As Boolean
        Private _HasVisibleFilterSpawnCallValue As Boolean
        Private _DispatchLoadID As Integer?
#End Region

        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
            _DispatchLoadID = Nothing
        End Sub

#Region "Properties"
        Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        ''' <summary>
        ''' DispatchLoadID does not change this flag, so it stays False unless a caller sets it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        Public Property DispatchLoadID As Integer?
            Get
                Return _DispatchLoadID
            End Get
            Set(value As Integer?)
                _DispatchLoadID = value

                ' Assigning Nothing leaves the flag as it was, and a later direct assignment to
                ' HasSpawnCallValue overrides what this setter did.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

    End Class
End Namespace
