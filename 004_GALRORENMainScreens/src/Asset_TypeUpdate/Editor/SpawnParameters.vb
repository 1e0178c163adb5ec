' Holds the two spawn-call flags that ISpawnParameters requires, plus an optional asset ID.
' Assigning a non-null AssetID also raises HasSpawnCallValue, so callers only need to set the ID.
Namespace Asset_TypeUpdate.Editor

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " Auto-Generated Code "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Both flags start False, so a new instance reports no spawn values until something sets
        ''' them.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False
        ''' <summary>
        ''' AssetID never touches this flag; only a direct assignment changes it.
        ''' </summary>
        Private _HasVisibleFilterSpawnCallValue As Boolean = False

        Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

#End Region

#Region " Custom Code (do not delete this line) "

        Private _AssetID As Integer?
        Public Property AssetID As Integer?
            Get
                Return _AssetID
            End Get
            Set(value As Integer?)
                _AssetID = value
                ' Assigning Nothing leaves the flag as it was. For example, setting 5 and then
                ' Nothing leaves AssetID as Nothing while HasSpawnCallValue stays True.
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
