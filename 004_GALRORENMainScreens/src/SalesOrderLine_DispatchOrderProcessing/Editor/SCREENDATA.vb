' Keeps one cache item shared across the editor screen and decides whether it can still be used,
' and defines the optional values passed in when the screen is spawned. IsValid checks the item
' against the data layer and its expiry time, and drops it once it is stale. SpawnParameters
' records each supplied value and raises HasSpawnCallValue as soon as any of them is set to a
' non-Nothing value.
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace SalesOrderLine_DispatchOrderProcessing.Editor

    Module SCREENDATA

#Region "Cache Items"

        ''' <summary>
        ''' Module members are shared, so every caller sees this one item, and IsValid may set it
        ''' back to Nothing.
        ''' </summary>
        Public Property CacheItem As CacheItem

#End Region

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            ' Or evaluates both conditions, so the expiry is read even when the cache is gone. For
            ' example, an expiry of 10:00 checked at 10:05 fails here even if the cache still
            ' exists.
            If Not APSV.DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) _
                    Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the item makes later calls return False at the first check without
                ' asking the data layer again.
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Both flags start False, so a new instance reports that nothing was passed.
        ''' </summary>
        Public Sub New()
            _HasSpawnCallValue = False
            _HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Private _CurrentStockCageStockLocationName As String = Nothing
        Private _LocationID As Integer? = Nothing
        Private _LocationName As String = Nothing
        Private _ScreenDispatchOrderID As Integer? = Nothing
        Private _ScreenStockCageStockLocationID As Integer? = Nothing

        ''' <summary>
        ''' Each setter follows the same rule: a non-Nothing value sets HasSpawnCallValue, but
        ''' assigning Nothing afterwards does not clear it.
        ''' </summary>
        Public Property CurrentStockCageStockLocationName As String
            Get
                Return _CurrentStockCageStockLocationName
            End Get
            Set(value As String)
                _CurrentStockCageStockLocationName = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Public Property LocationID As Integer?
            Get
                Return _LocationID
            End Get
            Set(value As Integer?)
                _LocationID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Public Property LocationName As String
            Get
                Return _LocationName
            End Get
            Set(value As String)
                _LocationName = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Public Property ScreenDispatchOrderID As Integer?
            Get
                Return _ScreenDispatchOrderID
            End Get
            Set(value As Integer?)
                _ScreenDispatchOrderID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Setting this to Nothing keeps any earlier True flag, so the flag means at least one
        ''' value was once supplied.
        ''' </summary>
        Public Property ScreenStockCageStockLocationID As Integer?
            Get
                Return _ScreenStockCageStockLocationID
            End Get
            Set(value As Integer?)
                _ScreenStockCageStockLocationID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
