' Carries the sales order ID that a caller supplies when opening the delivery editor; DataBinder
' copies it into Fields on the first refresh.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrder_Delivery.Editor
  'Define the data parameters required to load/open this screen
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SalesOrderID As Integer? = Nothing
    Public Property SalesOrderID As Integer?
      Get
        Return _SalesOrderID
      End Get
      Set(ByVal value As Integer?)
        _SalesOrderID = value
        ' Latches to True once a non-null ID is set; setting Nothing afterwards leaves it True.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    'Other SpawnParameters
  End Class
End Namespace
