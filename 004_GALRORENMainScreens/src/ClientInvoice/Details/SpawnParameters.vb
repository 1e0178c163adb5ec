' Carries the values passed when this screen is spawned: an optional invoice ID and a query-tab
' flag. Setting either to a meaningful value raises HasSpawnCallValue, and this class never lowers
' that flag again.
Imports RalnoRo.WinForms.Interfaces


Namespace ClientInvoice.Details
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Both flags start False, and HasVisibleFilterSpawnCallValue changes only when a caller
        ''' sets it, never through this class.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False
        Private _HasVisibleFilterSpawnCallValue As Boolean = False

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property


        Private _ClientInvoiceID As Integer? = Nothing
        Public Property ClientInvoiceID() As Nullable(Of Integer)
            Get
                Return _ClientInvoiceID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                ' Assigning Nothing after an ID was set leaves HasSpawnCallValue True, so the flag
                ' records that an ID was ever given.
                _ClientInvoiceID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False rather than Nothing, and only True raises HasSpawnCallValue, so
        ''' setting False or Nothing leaves the flag as it was.
        ''' </summary>
        Private _IsClientInvoiceQueryTab As Boolean? = False
        Public Property IsClientInvoiceQueryTab() As Nullable(Of Boolean)
            Get
                Return _IsClientInvoiceQueryTab
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                _IsClientInvoiceQueryTab = value
                If value.HasValue Then
                    If value = True Then HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class


End Namespace
