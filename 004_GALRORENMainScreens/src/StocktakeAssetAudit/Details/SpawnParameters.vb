Imports RalnoRo.WinForms.Interfaces
Namespace StocktakeAssetAudit.Details

  ''' <summary>
  ''' Only assigning StocktakeID changes a flag here; HasVisibleFilterSpawnCallValue is left for
  ''' outside code to set.
  ''' </summary>
  Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Starts False and is switched to True by the StocktakeID setter; nothing in this class resets
    ''' it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Nothing means no stocktake ID has been supplied.
    ''' </summary>
    Private _StocktakeID As Integer? = Nothing
    Public Property StocktakeID As Integer?
      Get
        Return _StocktakeID
      End Get
      Set(value As Integer?)
        _StocktakeID = value
        ' Only a non-null value sets the flag. Setting Nothing later leaves HasSpawnCallValue
        ' True.
        If value IsNot Nothing Then Me.HasSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
