' Carries values into the spawned editor and sets HasSpawnCallValue once a meaningful value
' arrives; these setters never reset it to False.
Namespace PickListItem_Unexpected.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Nothing here changes this flag, so it stays False unless a caller sets it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _IsUnexpected As Boolean? = False
        Public Property IsUnexpected As Boolean?
            Get
                Return _IsUnexpected
            End Get
            Set(value As Boolean?)
                _IsUnexpected = value
                If value.HasValue Then
                    ' Only True sets the flag; False or Nothing is stored but leaves the flag as
                    ' it was.
                    Select Case value
                        Case True
                            HasSpawnCallValue = True
                    End Select
                End If
            End Set
        End Property

        Private _PickListID As Integer? = Nothing
        Public Property PickListID As Integer?
            Get
                Return _PickListID
            End Get
            Set(value As Integer?)
                _PickListID = value
                ' Any value, including zero, marks a spawn call value.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
