' Carries the owner client used to open the undo-repatriation import details screen.
Namespace UndoRepatAssetActionImport.Details

    ''' <summary>
    ''' Opens the undo-repatriation import review for one owner client. Written from its caller
    ''' (SalesOrderLine_RepatSummary.List) after RepatAssetAction.Editor.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' Setting a client ID sets HasSpawnCallValue to true. Setting Nothing does not
                ' clear the flag, so it stays true once any value has been given.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
