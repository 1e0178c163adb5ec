' Carries optional asset type, client and service type IDs that a caller can pass in when opening
' the service contract editor. Setting any of them to a value also records that spawn values are
' present.
Imports RalnoRo.WinForms

Namespace ServiceContract.Editor


    Public Class SpawnParameters
        Implements Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start False. Of the two, only HasSpawnCallValue is changed by this class, and
        ''' its setters only ever raise it to True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _AssetTypeID As Integer? = Nothing
        Public Property AssetTypeID As Integer?
            Get
                Return _AssetTypeID
            End Get
            Set(value As Integer?)
                ' Assigning Nothing never resets the flag. For example, ClientID = 5 followed by
                ' ClientID = Nothing leaves HasSpawnCallValue True.
                _AssetTypeID = value
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _ServiceTypeID As Integer? = Nothing
        Public Property ServiceTypeID As Integer?
            Get
                Return _ServiceTypeID
            End Get
            Set(value As Integer?)
                _ServiceTypeID = value
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class


End Namespace
