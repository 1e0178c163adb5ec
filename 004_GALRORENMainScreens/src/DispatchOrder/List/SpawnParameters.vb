' Carries optional start values for the dispatch order list screen and exposes them through
' ISpawnParameters. Each typed setter stores its value and, when that value counts as given, also
' sets both HasSpawnCallValue and HasVisibleFilterSpawnCallValue to True. A caller therefore sets
' only the values it needs, and the flags follow. The setters never lower the flags, so the flags
' show whether any value was ever given, not whether one is present now.
Imports RalnoRo.WinForms.Interfaces

Namespace DispatchOrder.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        ' Required fields
        Private _HasSpawnCallValue As Boolean = False
        ''' <summary>
        ''' Both flags start False, so an instance with no values set reports that it has no spawn
        ''' values.
        ''' </summary>
        Private _HasVisibleFilterSpawnCallValue As Boolean = False

        Private _ConsignmentClientID As Integer? = Nothing
        Private _DispatchToClientID As Integer? = Nothing
        Private _FilterDispatchOrderStatusID As Integer? = Nothing
        ''' <summary>
        ''' Unlike the ID fields, IsRepatriation starts as False rather than Nothing. This default
        ''' does not raise the flags, because only the setter does that.
        ''' </summary>
        Private _IsRepatriation As Boolean? = False
        Private _OwnerClientID As Integer? = Nothing

#Region " Interface "

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set
                _HasSpawnCallValue = Value
            End Set
        End Property

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set
                _HasVisibleFilterSpawnCallValue = Value
            End Set
        End Property

#End Region

        Public Property ConsignmentClientID As Integer?
            Get
                Return _ConsignmentClientID
            End Get
            Set
                _ConsignmentClientID = Value
                ' Only a non-null value raises the flags. Assigning Nothing stores Nothing but
                ' leaves flags that are already True unchanged.
                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property


        Public Property DispatchToClientID As Integer?
            Get
                Return _DispatchToClientID
            End Get
            Set
                _DispatchToClientID = Value
                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property


        Public Property FilterDispatchOrderStatusID As Integer?
            Get
                Return _FilterDispatchOrderStatusID
            End Get
            Set
                _FilterDispatchOrderStatusID = Value
                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property


        Public Property IsRepatriation As Boolean?
            Get
                Return _IsRepatriation
            End Get
            Set
                _IsRepatriation = Value
                ' For a Boolean?, Value = True yields Nothing when Value is Nothing, and If treats
                ' that as False. So only True raises the flags, while False and Nothing leave them
                ' as they were.
                If Value = True Then HasSpawnCallValue = True
                If Value = True Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property


        Public Property OwnerClientID As Integer?
            Get
                Return _OwnerClientID
            End Get
            Set
                _OwnerClientID = Value
                If Value IsNot Nothing Then HasSpawnCallValue = True
                If Value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
