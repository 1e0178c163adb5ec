' Carries the optional IDs handed to this screen when another screen opens it, exposed through the
' spawn-parameter interface. Assigning a value to any ID marks the parameters as carrying a spawn
' value. Asset model, asset type and owner client IDs also mark a visible filter value.
' Consignment client and dispatch order IDs do not.
Namespace SalesOrderLine_DispatchApproval.Details
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' The ID setters only ever switch this flag to True. Assigning Nothing to an ID later leaves
    ''' it True, so callers must reset it themselves or use a new instance.
    ''' </summary>
    Private _HasSpawnCallValue As Boolean = False
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property

    ''' <summary>
    ''' This is True only after an asset model, asset type or owner client ID has been set, as
    ''' traced through the setters below.
    ''' </summary>
    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property

    Private _AssetModelID As Integer?
    Public Property AssetModelID As Integer?
        Get
            Return _AssetModelID
        End Get
        Set(value As Integer?)
            _AssetModelID = value
            ' A Nothing value is still stored, but it raises neither flag.
            If value.HasValue Then
                HasSpawnCallValue = True
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _AssetTypeID As Integer?
    Public Property AssetTypeID As Integer?
        Get
            Return _AssetTypeID
        End Get
        Set(value As Integer?)
            _AssetTypeID = value
            If value.HasValue Then
                HasSpawnCallValue = True
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _ConsignmentClientID As Integer?
    Public Property ConsignmentClientID As Integer?
        Get
            Return _ConsignmentClientID
        End Get
        Set(value As Integer?)
            _ConsignmentClientID = value
            ' Only the spawn flag is raised here. A consignment client ID alone leaves
            ' HasVisibleFilterSpawnCallValue False.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _DispatchOrderID As Integer?
    Public Property DispatchOrderID As Integer?
        Get
            Return _DispatchOrderID
        End Get
        Set(value As Integer?)
            _DispatchOrderID = value
            ' Like the consignment client ID, a dispatch order ID raises only the spawn flag and
            ' not the visible filter flag.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _OwnerClientID As Integer?
    Public Property OwnerClientID As Integer?
        Get
            Return _OwnerClientID
        End Get
        Set(value As Integer?)
            _OwnerClientID = value
            If value.HasValue Then
                HasSpawnCallValue = True
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
