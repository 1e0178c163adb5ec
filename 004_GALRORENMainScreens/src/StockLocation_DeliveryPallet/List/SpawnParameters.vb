' Carries the two flags of the ISpawnParameters interface for spawning the delivery pallet list
' screen. One flag marks whether a spawn call supplies a value and the other marks whether it
' supplies one for a visible filter.
Imports RalnoRo.WinForms.Components.Base
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Forms
Imports GALROREN.Common.DAL.Framework.TableView

Namespace StockLocation_DeliveryPallet.List
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  ' CODE THAT SHOULD NOT CHANGE ----------------------------------------------------- START

  Public Sub New()
    ' Both flags start False, which is already a Boolean's default in Visual Basic, so a new
    ' instance describes a spawn that passes no values until a caller sets them.
    HasSpawnCallValue = False
    HasVisibleFilterSpawnCallValue = False
  End Sub

  Private _HasSpawnCallValue As Boolean
  ''' <summary>
  ''' Plain backing-field property with no checks, so any holder of the interface can change the
  ''' flag at any time.
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Get
      Return _HasSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasSpawnCallValue = value
    End Set
  End Property

  Private _HasVisibleFilterSpawnCallValue As Boolean
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    Get
      Return _HasVisibleFilterSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasVisibleFilterSpawnCallValue = value
    End Set
  End Property


  ' CODE THAT SHOULD NOT CHANGE ------------------------------------------------------- END

End Class
End Namespace
