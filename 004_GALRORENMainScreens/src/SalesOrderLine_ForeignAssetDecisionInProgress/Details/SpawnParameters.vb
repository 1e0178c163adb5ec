Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details

    ''' <summary>
    ''' Holds an optional ClientID plus the two flags required by ISpawnParameters; giving a
    ''' non-null ClientID marks these parameters as carrying a spawn value.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "ISpawnParamters"

        ''' <summary>
        ''' Starts False, so a fresh instance reports no spawn value until ClientID gets a number.
        ''' </summary>
        Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' The ClientID setter leaves this flag alone, so it stays False unless assigned directly.
        ''' </summary>
        Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

        Public Property ClientID As Integer?
            Set(value As Integer?)
                _ClientID = value
                ' Assigning Nothing afterwards leaves HasSpawnCallValue True. Only a non-null
                ' ClientID ever sets the flag.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
            Get
                Return _ClientID
            End Get
        End Property
        ''' <summary>
        ''' Backing field for ClientID, so reading the property returns whatever was last assigned,
        ''' including Nothing.
        ''' </summary>
        Private _ClientID As Integer? = Nothing

    End Class

End Namespace
