' Carries optional filter values that another screen passes when opening the asset list. Each of
' the ten nullable properties stores its value in a backing field. Assigning a non-null value also
' raises both HasSpawnCallValue and HasVisibleFilterSpawnCallValue. The flags start False and
' these setters never lower them, so they record that some value was once supplied, not that one
' is still present.
Imports RalnoRo.WinForms.Interfaces

Namespace Asset.List
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Stays False until any filter setter receives a non-null value; nothing in this class
        ''' resets it, so assigning Nothing afterwards leaves it True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Every filter setter here raises this flag together with HasSpawnCallValue, but its own
        ''' public setter lets other code change it separately.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "Filter Spawn Call Values"
        Private _AssetModelID As Integer?
        Public Property AssetModelID As Integer?
            Get
                Return _AssetModelID
            End Get
            Set

                ' The backing field is written before the flags are considered, so assigning
                ' Nothing still clears an earlier value. Example: setting 5 and then Nothing
                ' leaves AssetModelID as Nothing while both flags stay True.
                _AssetModelID = Value

                ' Only a non-null value raises the flags; a null leaves them as they were.
                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _AssetTypeID As Integer?
        Public Property AssetTypeID As Integer?
            Get
                Return _AssetTypeID
            End Get
            Set

                _AssetTypeID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _CompositeOwnerClientID As Integer?
        Public Property CompositeOwnerClientID As Integer?
            Get
                Return _CompositeOwnerClientID
            End Get
            Set

                _CompositeOwnerClientID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _ConsignmentClientID As Integer?
        Public Property ConsignmentClientID As Integer?
            Get
                Return _ConsignmentClientID
            End Get
            Set

                _ConsignmentClientID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' The two delivery dates are independent: setting only DeliveryFromDate raises the flags
        ''' while DeliveryToDate stays Nothing, and nothing here checks that the from date precedes
        ''' the to date.
        ''' </summary>
        Private _DeliveryFromDate As Date?
        Public Property DeliveryFromDate As Date?
            Get
                Return _DeliveryFromDate
            End Get
            Set

                _DeliveryFromDate = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _DeliveryToDate As Date?
        Public Property DeliveryToDate As Date?
            Get
                Return _DeliveryToDate
            End Get
            Set

                _DeliveryToDate = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _FilterAssetStatusID As Integer?
        Public Property FilterAssetStatusID As Integer?
            Get
                Return _FilterAssetStatusID
            End Get
            Set

                _FilterAssetStatusID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _FilterServiceTypeID As Integer?
        Public Property FilterServiceTypeID As Integer?
            Get
                Return _FilterServiceTypeID
            End Get
            Set

                _FilterServiceTypeID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _ManufacturerID As Integer?
        Public Property ManufacturerID As Integer?
            Get
                Return _ManufacturerID
            End Get
            Set

                _ManufacturerID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' This setter follows the same pattern as the others, and any one of the ten receiving a
        ''' value is enough to raise both flags.
        ''' </summary>
        Private _ServiceContractID As Integer?
        Public Property ServiceContractID As Integer?
            Get
                Return _ServiceContractID
            End Get
            Set

                _ServiceContractID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
#End Region 'Filter Spawn Call Values


    End Class
End Namespace
