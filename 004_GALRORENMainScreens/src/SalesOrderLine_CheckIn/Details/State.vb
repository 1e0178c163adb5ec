' Holds a read-only snapshot of six check-in flags covering the grid, the sales order ID, the
' delivery pallet's check-in status and location, active status and the sales order's check-in
' status.
Namespace SalesOrderLine_CheckIn.Details
Public Structure State

#Region "Constructors"

  ''' <summary>
  ''' The flags can be set only through this constructor and have no setters, so recording a change
  ''' means creating a new State. A default State created without arguments has every flag False.
  ''' </summary>
  Public Sub New(HasInvalidGrid As  Boolean, HasNoSalesOrderID As  Boolean, IsDeliveryPalletCheckedIn As  Boolean, IsDifferentDeliveryPalletLocation As  Boolean, IsNotActive As  Boolean, IsSalesOrderCheckedIn As  Boolean)
    _HasInvalidGrid = HasInvalidGrid
    _HasNoSalesOrderID = HasNoSalesOrderID
    _IsDeliveryPalletCheckedIn = IsDeliveryPalletCheckedIn
    _IsDifferentDeliveryPalletLocation = IsDifferentDeliveryPalletLocation
    _IsNotActive = IsNotActive
    _IsSalesOrderCheckedIn = IsSalesOrderCheckedIn
  End Sub

#End Region 'Constructors

#Region "Member Variables"

  Private _HasInvalidGrid As Boolean
  Private _HasNoSalesOrderID As Boolean
  Private _IsDeliveryPalletCheckedIn As Boolean
  Private _IsDifferentDeliveryPalletLocation As Boolean
  Private _IsNotActive As Boolean
  Private _IsSalesOrderCheckedIn As Boolean

#End Region 'Member Variables

#Region "Member Properties"

  Public ReadOnly Property HasInvalidGrid() As  Boolean
    Get
      Return _HasInvalidGrid
    End Get
  End Property

  Public ReadOnly Property HasNoSalesOrderID() As  Boolean
    Get
      Return _HasNoSalesOrderID
    End Get
  End Property

  Public ReadOnly Property IsDeliveryPalletCheckedIn() As  Boolean
    Get
      Return _IsDeliveryPalletCheckedIn
    End Get
  End Property

  Public ReadOnly Property IsDifferentDeliveryPalletLocation() As  Boolean
    Get
      Return _IsDifferentDeliveryPalletLocation
    End Get
  End Property

  Public ReadOnly Property IsNotActive() As  Boolean
    Get
      Return _IsNotActive
    End Get
  End Property

  Public ReadOnly Property IsSalesOrderCheckedIn() As  Boolean
    Get
      Return _IsSalesOrderCheckedIn
    End Get
  End Property

#End Region 'Member Properties

End Structure 'State
End Namespace 'GALROREN.Main.Screens.SalesOrderLine_CheckIn.Details
