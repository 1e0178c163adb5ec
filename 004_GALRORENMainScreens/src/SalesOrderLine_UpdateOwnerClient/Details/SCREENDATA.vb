' Holds the cache handle for the new-owner combo box and the parameters passed when this screen is
' spawned. IsValid accepts a missing handle, meaning an empty combo, and only rejects and clears a
' handle that has left the owner-client cache or expired. Setting OwnerClientID to a value raises
' both spawn flags.
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Components.Controls
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_UpdateOwnerClient.Details

    Module SCREENDATA

#Region "Module Level Data"

        Public Property NewOwnerClientIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean

            ' Unlike the filter panel and grid checks, Nothing is accepted here and falls through
            ' to True.
            If NewOwnerClientIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.Client_OwnerList.CacheExists(NewOwnerClientIDComboBox_CACHEITEM.CacheItemID) OrElse
                        NewOwnerClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    'Setting to nothing (Empty ComboBox)
                    NewOwnerClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

#End Region

    End Module

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _OwnerClientID As Integer? = Nothing
        Public Property OwnerClientID As Integer?
            Get
                Return _OwnerClientID
            End Get
            Set(value As Integer?)
                _OwnerClientID = value
#Region "Setting Properties"
                ' The flags are only ever set, never reset, so assigning Nothing to the ID
                ' afterwards leaves them True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
#End Region
#Region "Setting Filter Panel Properties"
                If value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If
#End Region
            End Set
        End Property

    End Class

End Namespace
