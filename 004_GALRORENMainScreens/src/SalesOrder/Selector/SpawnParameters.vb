Namespace SalesOrder.Selector

    ''' <summary>
    ''' Options for opening the order selector: a preselected order and the filter values the
    ''' selector starts with. Written from its callers after RepatAssetAction.Editor.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Raised by any setter given a value and never lowered here.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Raised only by the Main_ filter setters, together with HasSpawnCallValue. SalesOrderID
        ''' and IsAutoSelect never raise it, so a caller passing just an order gets
        ''' HasSpawnCallValue True and this flag False.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Nothing by default, so HasValue False means no order was passed.
        ''' </summary>
        Private _SalesOrderID As Integer? = Nothing
        ''' <summary>
        ''' Giving a value raises HasSpawnCallValue. Setting Nothing stores Nothing but leaves any
        ''' flag raised earlier, so the flags record that a value was once given, not what is held
        ''' now.
        ''' </summary>
        Public Property SalesOrderID As Integer?
            Get
                Return _SalesOrderID
            End Get
            Set(value As Integer?)
                _SalesOrderID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _IsAutoSelect As Boolean? = Nothing
        ''' <summary>
        ''' The setter tests HasValue, not the Boolean itself. IsAutoSelect = False therefore still
        ''' raises HasSpawnCallValue.
        ''' </summary>
        Public Property IsAutoSelect As Boolean?
            Get
                Return _IsAutoSelect
            End Get
            Set(value As Boolean?)
                _IsAutoSelect = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _Main_ConsignmentClientID As Integer? = Nothing
        ''' <summary>
        ''' Each Main_ property raises both flags when given a value. Any one of them, such as
        ''' Main_IsUnconfirmed = False, marks the spawn as carrying a visible filter value.
        ''' </summary>
        Public Property Main_ConsignmentClientID As Integer?
            Get
                Return _Main_ConsignmentClientID
            End Get
            Set(value As Integer?)
                _Main_ConsignmentClientID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _Main_IsUnconfirmed As Boolean? = Nothing
        Public Property Main_IsUnconfirmed As Boolean?
            Get
                Return _Main_IsUnconfirmed
            End Get
            Set(value As Boolean?)
                _Main_IsUnconfirmed = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _Main_IsIncoming As Boolean? = Nothing
        Public Property Main_IsIncoming As Boolean?
            Get
                Return _Main_IsIncoming
            End Get
            Set(value As Boolean?)
                _Main_IsIncoming = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _Main_IsSeparate As Boolean? = Nothing
        Public Property Main_IsSeparate As Boolean?
            Get
                Return _Main_IsSeparate
            End Get
            Set(value As Boolean?)
                _Main_IsSeparate = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _Main_IsNotFullyInvoiced As Boolean? = Nothing
        ''' <summary>
        ''' This is the last of the five filter properties. A new filter property needs the same two
        ''' flag assignments in its setter to be reported through HasVisibleFilterSpawnCallValue.
        ''' </summary>
        Public Property Main_IsNotFullyInvoiced As Boolean?
            Get
                Return _Main_IsNotFullyInvoiced
            End Get
            Set(value As Boolean?)
                _Main_IsNotFullyInvoiced = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
