' Carries the values passed in when the editor is opened. HasSpawnCallValue records whether any of
' them was supplied.
Namespace StockLocation_MoveDispatchPallet.Editor

  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _StockLocationName As String = Nothing

    Public Property StockLocationName As String
      Get
        Return _StockLocationName
      End Get
      Set(value As String)
        _StockLocationName = value
        ' Only a non-null value raises the flag, and setting Nothing later leaves it True.
        If Not value Is Nothing Then HasSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
