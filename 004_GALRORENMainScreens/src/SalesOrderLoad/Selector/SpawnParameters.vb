Namespace SalesOrderLoad.Selector

    ''' <summary>
    ''' Options for opening the load selector: a preselected load and the active filter. Written
    ''' from its callers after RepatAssetAction.Editor.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Raised by any setter given a value and never lowered here.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _SalesOrderLoadID As Integer? = Nothing
        Public Property SalesOrderLoadID As Integer?
            Get
                Return _SalesOrderLoadID
            End Get
            Set(value As Integer?)
                _SalesOrderLoadID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _Main_IsActive As Boolean? = Nothing
        Public Property Main_IsActive As Boolean?
            Get
                Return _Main_IsActive
            End Get
            Set(value As Boolean?)
                _Main_IsActive = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
