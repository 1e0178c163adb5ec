Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces

Namespace Asset.Selector
''' <summary>
''' HasSpawnCallValue only ever goes from False to True here; setting a filter back to Nothing later
''' leaves it marked.
''' </summary>
Public Class SpawnParameters : Implements ISpawnParameters

     Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
     Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

     Private _AssetID As Integer? = Nothing
     ''' <summary>
     ''' An asset to filter on.
     ''' </summary>
     ''' <remarks>
     ''' When this is set to a value, HasSpawnCallValue is also marked.
     ''' </remarks>
     Public Property AssetID As Integer?
          Get
               Return _AssetID
          End Get
          Set(value As Integer?)
               _AssetID = value
               If value.HasValue Then
                    HasSpawnCallValue = True
               End If
          End Set
     End Property

     ''' <summary>
     ''' Defaults to False, not Nothing, and setting False does not mark HasSpawnCallValue; only
     ''' True does, so "not in stock" alone is never recorded as a preset.
     ''' </summary>
     Private _IsInStock As Boolean? = False
     ''' <summary>
     ''' Whether to filter on assets that are in stock.
     ''' </summary>
     ''' <remarks>
     ''' When this is set to True, HasSpawnCallValue is also marked.
     ''' </remarks>
     Public Property IsInStock As Boolean?
          Get
               Return _IsInStock
          End Get
          Set(value As Boolean?)
               _IsInStock = value
               If value.HasValue Then
                    If value Then
                         HasSpawnCallValue = True
                    End If
               End If
          End Set
     End Property

     Private _LocationID As Integer? = Nothing
     ''' <summary>
     ''' A location to filter on.
     ''' </summary>
     ''' <remarks>
     ''' When this is set to a value, HasSpawnCallValue is also marked.
     ''' </remarks>
     Public Property LocationID As Integer?
          Get
               Return _LocationID
          End Get
          Set(value As Integer?)
               _LocationID = value
               If value.HasValue Then
                    HasSpawnCallValue = True
               End If
          End Set
     End Property

     Private _Search As String = Nothing
     Public Property Search As String
          Get
               Return _Search
          End Get
          Set(value As String)
               ' An empty string still marks HasSpawnCallValue; only Nothing leaves it unset.
               _Search = value
               If value IsNot Nothing Then
                    HasSpawnCallValue = True
               End If
          End Set
     End Property

End Class
End Namespace
