' Carries values handed to this editor when another screen opens it, namely a line type record id
' and an invoice type to preset. Assigning either one a value turns on HasSpawnCallValue.
Namespace DebitCreditInvoiceLineType.Editor
''' <summary>
''' Define the Spawn Parameters, allow for returning of spawning form results
''' </summary>
''' <remarks></remarks>
Public Class SpawnParameters
   Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

   Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
   ''' <summary>
   ''' No setter in this class touches it, so it stays False unless assigned directly.
   ''' </summary>
   Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

   Private _DebitCreditInvoiceLineTypeID As Integer? = Nothing
   Property DebitCreditInvoiceLineTypeID As Integer?
      Get
         Return Me._DebitCreditInvoiceLineTypeID
      End Get
      Set(value As Integer?)
         Me._DebitCreditInvoiceLineTypeID = value
         ' The flag only ever turns on: setting InvoiceTypeID to 3 and then to Nothing still
         ' leaves HasSpawnCallValue True.
         If value.HasValue Then Me.HasSpawnCallValue = True
      End Set
   End Property
   
   Private _InvoiceTypeID As Integer? = Nothing
   Property InvoiceTypeID As Integer?
      Get
         Return Me._InvoiceTypeID
      End Get
      Set(value As Integer?)
         Me._InvoiceTypeID = value
         If value.HasValue Then Me.HasSpawnCallValue = True
      End Set
   End Property


End Class


End Namespace
