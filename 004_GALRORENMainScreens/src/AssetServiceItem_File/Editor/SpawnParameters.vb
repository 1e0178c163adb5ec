Imports RalnoRo.WinForms.Interfaces

Namespace AssetServiceItem_File.Editor
''' <summary>
''' Class for receiving and setting the passed spawn parameters
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Properties"
    ''' <summary>
    ''' Get/Set AssetServiceItemID PK value
    ''' </summary>
    Public Property AssetServiceItemID As Integer?
        Get
            Return _AssetServiceItemID
        End Get
        Set(ByVal value As Integer?)
            _AssetServiceItemID = value
            ' Setting an ID turns HasSpawnCallValue on, but setting Nothing leaves it as it was,
            ' so clear the flag explicitly if an ID is withdrawn.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property : Private _AssetServiceItemID As Integer? = Nothing

    ''' <summary>
    ''' Get/Set whether an identifier is passed during spawn call
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            ' Independent of AssetServiceItemID: setting False here does not clear a stored ID.
            _HasSpawnCallValue = value
        End Set
    End Property : Private _HasSpawnCallValue As Boolean = False

    ''' <summary>
    ''' Get/Set whether a visible filter is passed during spawn call
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property : Private _HasVisibleFilterSpawnCallValue As Boolean = False
#End Region

End Class
End Namespace
