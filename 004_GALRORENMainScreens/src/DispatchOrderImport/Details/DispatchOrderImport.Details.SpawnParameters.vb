Imports RalnoRo.WinForms.Interfaces

Namespace DispatchOrderImport.Details
''' <summary>
''' Carries an optional dispatch order ID for ISpawnParameters, and marks HasSpawnCallValue whenever
''' an ID is assigned through the DispatchOrderID property rather than the backing field.
''' </summary>
Public Class SpawnParameters 

  Implements ISpawnParameters


  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  ''' <summary>
  ''' No member of this class sets this flag, so it reads False unless a caller assigns it directly.
  ''' </summary>
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


Private _DispatchOrderID As Integer?

  Public Property DispatchOrderID As Integer? 
    Get
      Return _DispatchOrderID
    End Get

    Set(ByVal value As Integer?)
      _DispatchOrderID = value
	  ' Only a non-null ID sets the flag. Assigning Nothing afterwards leaves HasSpawnCallValue
	  ' True.
	  If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
