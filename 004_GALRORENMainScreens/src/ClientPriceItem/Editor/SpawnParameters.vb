' Carries the optional asset type, client and invoice line type IDs handed to the editor when
' another screen opens it. It also flags whether any of them was supplied. Each setter stores its
' value and sets HasSpawnCallValue when the value is non-Nothing. No setter ever clears the flag,
' so once any ID has been given it stays True even if that ID is later set back to Nothing.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPriceItem.Editor

Public Class SpawnParameters
    Implements ISpawnParameters

    Private _AssetTypeID As Integer?
    Private _ClientID As Integer?
    Private _InvoiceLineTypeID As Integer?

    ''' <summary>
    ''' Starts with both flags False and no IDs, so an instance that is never populated reports no
    ''' spawn values.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
        _AssetTypeID = Nothing
        _ClientID = Nothing
        _InvoiceLineTypeID = Nothing
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property AssetTypeID As Integer?
        Get
            Return _AssetTypeID
        End Get
        Set(value As Integer?)
            _AssetTypeID = value
            ' This is a one-way latch: assigning Nothing leaves HasSpawnCallValue as it was.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property InvoiceLineTypeID As Integer?
        Get
            Return _InvoiceLineTypeID
        End Get
        Set(value As Integer?)
            _InvoiceLineTypeID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
