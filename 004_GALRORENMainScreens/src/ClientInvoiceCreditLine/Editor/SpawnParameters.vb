' Carries the optional record keys passed to the editor when it is spawned. Setting either key to
' a value marks the spawn as carrying a value.
Option Explicit On
Option Infer Off
Option Strict On

Namespace ClientInvoiceCreditLine.Editor

  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
    Public Sub New()
    End Sub

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Neither setter in this class changes this flag, so it stays False unless set directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientInvoiceCreditLineID As Integer? = Nothing
    Public Property ClientInvoiceCreditLineID As Integer?
      Get
        Return _ClientInvoiceCreditLineID
      End Get
      Set(ByVal value As Integer?)
        _ClientInvoiceCreditLineID = value

        ' Setting a key back to Nothing does not reset HasSpawnCallValue. Once the flag becomes
        ' True, it stays True.
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

    Private _ClientInvoiceID As Integer? = Nothing
    Public Property ClientInvoiceID As Integer?
      Get
        Return _ClientInvoiceID
      End Get
      Set(ByVal value As Integer?)
        _ClientInvoiceID = value

        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

  End Class


End Namespace
