' Carries optional search values supplied when the selector is opened and records whether any were
' given. Each setter stores its value and sets HasSpawnCallValue to True when that value is not
' Nothing. No code here sets the flag back to False.
Namespace Asset_StocktakeSimple.Selector
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start False. HasVisibleFilterSpawnCallValue is never changed by this class.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "Spawn Search Parameters"
        Private _AssetID As Integer? = Nothing
        Public Property AssetID As Integer?
            Get
                Return _AssetID
            End Get
            Set(value As Integer?)
                _AssetID = value
                ' Because the flag is only ever raised, setting AssetID to 5 and then to Nothing
                ' leaves HasSpawnCallValue True even though no value remains.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _Search As String = Nothing
        Public Property Search As String
            Get
                Return _Search
            End Get
            Set(value As String)
                _Search = value
                ' An empty string is not Nothing, so assigning "" still counts as a supplied
                ' value.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _StocktakeStockLocationID As Integer? = Nothing
        Public Property StocktakeStockLocationID As Integer?
            Get
                Return _StocktakeStockLocationID
            End Get
            Set(value As Integer?)
                _StocktakeStockLocationID = value
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

    End Class
End Namespace
