' Carries the optional filter values a caller passes when spawning the batch destruction approval
' screen, exposed through ISpawnParameters. Each nullable property has a backing field that starts
' as Nothing, and its setter raises both HasSpawnCallValue and HasVisibleFilterSpawnCallValue
' whenever a value is assigned. No setter ever lowers the flags, so once any property has been
' given a value, assigning Nothing later leaves both flags True. The flags therefore tell whether
' at least one value was ever set, not whether one is set now.
Namespace SalesOrderLine_BatchDestructionApproval.Details
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Defaults to False; the property setters below only ever set it to True, and nothing in this
    ''' class resets it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Every setter here raises this flag together with HasSpawnCallValue, so the two agree unless
    ''' a caller writes one of them directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    Private _AssetStatusID As Integer? = Nothing
    Public Property AssetStatusID As Integer?
        Get
            Return _AssetStatusID
        End Get
        Set(value As Integer?)
            _AssetStatusID = value
            ' Example: setting AssetStatusID = 5 stores 5 and sets both flags True. Setting it to
            ' Nothing afterwards clears the field, but both flags stay True.
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _AssetTypeID As Integer? = Nothing
    Public Property AssetTypeID As Integer?
        Get
            Return _AssetTypeID
        End Get
        Set(value As Integer?)
            _AssetTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _CompositeOwnerClientID As Integer? = Nothing
    Public Property CompositeOwnerClientID As Integer?
        Get
            Return _CompositeOwnerClientID
        End Get
        Set(value As Integer?)
            _CompositeOwnerClientID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _ConsignmentClientID As Integer? = Nothing
    Public Property ConsignmentClientID As Integer?
        Get
            Return _ConsignmentClientID
        End Get
        Set(value As Integer?)
            _ConsignmentClientID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    ''' DestructionApprovedDate is the only Date? value here; any non-Nothing date raises the flags
    ''' just as the integer IDs do.
    ''' </summary>
    Private _DestructionApprovedDate As Date? = Nothing
    Public Property DestructionApprovedDate As Date?
        Get
            Return _DestructionApprovedDate
        End Get
        Set(value As Date?)
            _DestructionApprovedDate = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _FilterAssetMatchTypeID As Integer? = Nothing
    Public Property FilterAssetMatchTypeID As Integer?
        Get
            Return _FilterAssetMatchTypeID
        End Get
        Set(value As Integer?)
            _FilterAssetMatchTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _OriginatorClientID As Integer? = Nothing
    Public Property OriginatorClientID As Integer?
        Get
            Return _OriginatorClientID
        End Get
        Set(value As Integer?)
            _OriginatorClientID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
