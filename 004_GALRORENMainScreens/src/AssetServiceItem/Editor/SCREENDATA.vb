' Keeps module-level cache handles for the asset service item editor and checks whether they are
' still usable, alongside a parameter object used when spawning it. IsValid checks the main cache
' item first, then each optional combo box cache item in turn. Whichever item has left the data
' layer cache or expired is cleared, and the first such failure returns False. SpawnParameters
' flags that it carries a spawn value once an ID is assigned.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV

Namespace AssetServiceItem.Editor
Module SCREENDATA
#Region " Properties "

#Region " Cache Items (for quick access where needed, primarily when page first loads) "
    Public Property CacheItem As CacheItem
    Public Property CannibalisePartsYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property RepairSuccessYNAnswerIDComboBox_CACHEITEM As CacheItem
#End Region


#End Region

#Region " Methods "

#Region " IsValid "

    Public Function IsValid() As Boolean

        ' Check Main element first: if this is 'no good', return false right away
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not (DataLayer.AssetServiceItem.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
            ' Check any other cached objects, setting them to nothing if no longer in cache
        ElseIf Not CannibalisePartsYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.YNAnswer_YesNo.CacheExists(CannibalisePartsYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse CannibalisePartsYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            CannibalisePartsYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        ElseIf Not RepairSuccessYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.YNAnswer_PassFail.CacheExists(RepairSuccessYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse RepairSuccessYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            RepairSuccessYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        Else
            Return (True)
        End If

    End Function

#End Region

#End Region

End Module

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " ISpawnParameters "

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region " Properties "

    Private _AssetServiceItemID As Integer? = Nothing
    Public Property AssetServiceItemID As Integer?
        Get
            Return (_AssetServiceItemID)
        End Get
        Set(ByVal value As Integer?)
            _AssetServiceItemID = value
            ' Assigning Nothing leaves the flag untouched, so once set it stays True.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class

End Namespace
