' Holds optional client, start-date and invoice-line-type values for opening a client price list,
' and two flags that record whether any of them was ever given.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPrice.List
Public Class SpawnParameters
    Implements ISpawnParameters
#Region "UberControl_Interface"
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
#End Region
#Region "Complex_ScreenSpawner"
    ''' <summary>
    ''' Only the setters below raise this flag, and nothing here ever lowers it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Private _ClientID As Integer?
    Public Property ClientID As Integer?
        Set(value As Integer?)
            _ClientID = value

            ' Both flags rise on any value; assigning Nothing leaves them unchanged. So ClientID =
            ' 5 followed by ClientID = Nothing keeps both flags True.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
            If value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If

        End Set
        Get
            Return _ClientID
        End Get
    End Property
    Private _FromDate As Date?
    Public Property FromDate As Date?
        Set(value As Date?)
            _FromDate = value

            ' FromDate follows the same rule as ClientID.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
            If value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If

        End Set
        Get
            Return _FromDate
        End Get
    End Property
    Private _InvoiceLineTypeID As Integer?
    Public Property InvoiceLineTypeID As Integer?
        Set(value As Integer?)
            _InvoiceLineTypeID = value

            ' Only HasValue is tested, so an ID of 0 still counts as supplied and raises both
            ' flags.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
            If value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If

        End Set
        Get
            Return _InvoiceLineTypeID
        End Get
    End Property
#End Region
End Class
End Namespace
