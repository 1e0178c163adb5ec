' Carries the sales order line id passed in when the editor is opened.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_AssetSerialNo.Editor
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SalesOrderLineID As Integer? = Nothing
    Public Property SalesOrderLineID As Integer?
      Get
        Return _SalesOrderLineID
      End Get
      Set(value As Integer?)
        _SalesOrderLineID = value
        ' The flag is only ever raised here, so setting Nothing afterwards leaves
        ' HasSpawnCallValue True.
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property

  End Class
End Namespace
