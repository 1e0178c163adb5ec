' Carries the optional asset type, client and service contract IDs passed when the screen is
' spawned, and uses two flags to record whether any of them was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace ServiceContractAssignment.Details

Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Spawn Parameters"
    ''' <summary>
    ''' Both flags start False, and only the ID setters in this class raise them; no setter here
    ''' lowers them again.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

#Region "Properties"
    Private _AssetTypeID As Int32? = Nothing
    Public Property AssetTypeID() As Int32?
        Get
            Return _AssetTypeID
        End Get
        Set(value As Int32?)
            _AssetTypeID = value
            ' Setting a value raises both flags, but assigning Nothing later leaves them True.
            ' After ClientID = 5 followed by ClientID = Nothing, the flags still report a spawn
            ' value.
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property
    Private _ClientID As Int32? = Nothing
    Public Property ClientID() As Int32?
        Get
            Return _ClientID
        End Get
        Set(value As Int32?)
            _ClientID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property
    Private _ServiceContractID As Int32? = Nothing
    Public Property ServiceContractID() As Int32?
        Get
            Return _ServiceContractID
        End Get
        Set(value As Int32?)
            _ServiceContractID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property
#End Region

End Class

End Namespace
