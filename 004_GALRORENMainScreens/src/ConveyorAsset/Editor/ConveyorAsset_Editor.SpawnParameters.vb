Imports RalnoRo.WinForms.Framework
Imports GALROREN.Common.Framework
Imports GALROREN.Common.DAL.Serial
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Interfaces

Namespace ConveyorAsset.Editor
  ''' <summary>
  ''' Holds the conveyor asset ID passed in by the caller, plus the two flags ISpawnParameters
  ''' exposes.
  ''' </summary>
  Public Class SpawnParameters : Implements ISpawnParameters

    Private _ConveyorAssetID As Int32? = Nothing

    ''' <summary>
    ''' Only the ConveyorAssetID setter turns this on here, and nothing in this class turns it back
    ''' off.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False  Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property ConveyorAssetID As Int32?
      Get
        Return _ConveyorAssetID
      End Get
      Set(value As Int32?)
        _ConveyorAssetID = value
        ' Assigning Nothing leaves HasSpawnCallValue unchanged, so clearing the ID later does not
        ' undo an earlier True.
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property
  End Class
End Namespace
