' Keeps the editor's shared cache handles in a module and checks whether they are still usable,
' and defines the parameters passed when the editor is opened. IsValid checks the main cache item
' first, then each combo box cache item that is set. A missing or expired entry is cleared to
' Nothing and fails the check at once, so later items are not checked on that call. Setting either
' ID on SpawnParameters to a value marks it as carrying a spawn value.
Namespace ServiceItemFailureCategory.Editor
Module SCREENDATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Property FailureTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property FailureCategoryIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        ' A null main item fails without looking at the combo box items.
        If CacheItem Is Nothing Then Return False

        ' Or, not OrElse, means both the existence lookup and the expiry test always run; an item
        ' expiring exactly now counts as expired.
        If Not Common.Helpers.APSV.DataLayer.ServiceItemFailureCategory.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Combo box items are optional: Nothing passes, and only a set item that is missing or
        ' expired fails.
        If FailureTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso
            (Not Common.Helpers.APSV.DataLayer.FailureType.CacheExists(FailureTypeIDComboBox_CACHEITEM.CacheItemID) Or FailureTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            FailureTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If FailureCategoryIDComboBox_CACHEITEM IsNot Nothing AndAlso
            (Not Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(FailureCategoryIDComboBox_CACHEITEM.CacheItemID) Or FailureCategoryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            FailureCategoryIDComboBox_CACHEITEM = Nothing
            Return False
        End If


        Return True
    End Function

End Module

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub


    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property ServiceItemFailureCategoryID As Integer?
        Set(value As Integer?)
            _ServiceItemFailureCategoryID = value
            ' Assigning Nothing leaves the flag as it was, so once any ID has been given,
            ' HasSpawnCallValue stays True.
            If value.HasValue = True Then HasSpawnCallValue = True
        End Set
        Get
            Return _ServiceItemFailureCategoryID
        End Get
    End Property
    Private _ServiceItemFailureCategoryID As Integer? = Nothing

    Public Property ServiceItemID As Integer?
        Set(value As Integer?)
            _ServiceItemID = value
            If value.HasValue = True Then HasSpawnCallValue = True
        End Set
        Get
            Return _ServiceItemID
        End Get
    End Property
    Private _ServiceItemID As Integer? = Nothing

End Class

End Namespace
