' Carries the optional IDs passed in when the contract assignment editor is spawned. Each ID
' setter also records through HasSpawnCallValue that at least one real value was supplied. Nothing
' in this class ever turns that flag back off.
Option Strict On
Option Explicit On
Namespace ServiceContractAssignment.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " SpawnParameters "
    ''' <summary>
    ''' This starts False and only the ID setters change it, and only to True. Setting ClientID to 7
    ''' and then to Nothing leaves it True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No member of this class writes to this flag, so it stays False unless set directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    Private _AssetTypeID As Nullable(Of Integer) = Nothing
    Public Property AssetTypeID() As Nullable(Of Integer)
        Get
            Return _AssetTypeID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _AssetTypeID = value
            ' Assigning Nothing stores Nothing but leaves the flag as it was. The same rule holds
            ' in each of the four setters.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _ClientID As Nullable(Of Integer) = Nothing
    Public Property ClientID() As Nullable(Of Integer)
        Get
            Return _ClientID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _ClientID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _ServiceContractAssignmentID As Nullable(Of Integer) = Nothing
    Public Property ServiceContractAssignmentID() As Nullable(Of Integer)
        Get
            Return _ServiceContractAssignmentID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _ServiceContractAssignmentID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _ServiceContractID As Nullable(Of Integer) = Nothing
    Public Property ServiceContractID() As Nullable(Of Integer)
        Get
            Return _ServiceContractID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _ServiceContractID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class
End Namespace
