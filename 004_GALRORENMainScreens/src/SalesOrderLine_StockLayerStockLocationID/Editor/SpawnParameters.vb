' Collects optional values passed in when the editor is spawned. Each setter raises
' HasSpawnCallValue as soon as a meaningful value arrives, so callers can tell whether anything
' was supplied. Only these setters raise the flag and none of them lowers it, so setting a value
' back to False or Nothing leaves it True.
Namespace SalesOrderLine_StockLayerStockLocationID.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Starts False and stays that way until a setter below receives True or a non-null number.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _IsAssetServiceItem As Boolean? = False
    Public Property IsAssetServiceItem As Boolean?
        Get
            Return _IsAssetServiceItem
        End Get
        Set(value As Boolean?)
            _IsAssetServiceItem = value
            ' A Nothing value counts as False here, so only an explicit True sets the flag.
            If value Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _IsCloseOnSave As Boolean? = False
    Public Property IsCloseOnSave As Boolean?
        Get
            Return _IsCloseOnSave
        End Get
        Set(value As Boolean?)
            _IsCloseOnSave = value
            If value Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _ReverseRepairParentAssetInstanceID As Integer? = Nothing
    Public Property ReverseRepairParentAssetInstanceID As Integer?
        Get
            Return _ReverseRepairParentAssetInstanceID
        End Get
        Set(value As Integer?)
            _ReverseRepairParentAssetInstanceID = value
            ' Any number counts, including zero; only Nothing leaves the flag untouched.
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _SalesOrderLineID As Integer? = Nothing
    Public Property SalesOrderLineID As Integer?
        Get
            Return _SalesOrderLineID
        End Get
        Set(value As Integer?)
            _SalesOrderLineID = value
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
