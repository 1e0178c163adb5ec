' Carries optional values passed when the stocktake asset details screen is spawned, and records
' which kinds were supplied. Each setter stores its value and may raise flags: a supplied value
' sets HasSpawnCallValue, and all but StocktakeID also set HasVisibleFilterSpawnCallValue. The
' property setters only set these flags and never clear them.
Namespace StocktakeAsset.Details
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _IsCurrentUser As Boolean? = False
    Public Property IsCurrentUser As Boolean?
        Get
            Return _IsCurrentUser
        End Get
        Set(value As Boolean?)
            _IsCurrentUser = value
            ' Only an explicit True counts as supplied, so False or Nothing leaves both flags as
            ' they were, and setting False after True does not reset them.
            If value.HasValue AndAlso value.Value Then HasSpawnCallValue = True
            If value.HasValue AndAlso value.Value Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _IsRecent As Boolean? = False
    Public Property IsRecent As Boolean?
        Get
            Return _IsRecent
        End Get
        Set(value As Boolean?)
            _IsRecent = value
            If value.HasValue AndAlso value.Value Then HasSpawnCallValue = True
            If value.HasValue AndAlso value.Value Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _StocktakeID As Integer? = Nothing
    Public Property StocktakeID As Integer?
        Get
            Return _StocktakeID
        End Get
        Set(value As Integer?)
            _StocktakeID = value
            ' Any value, including 0, marks a spawn value but not a visible filter one.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _StocktakeStockLocationName As String = Nothing
    Public Property StocktakeStockLocationName As String
        Get
            Return _StocktakeStockLocationName
        End Get
        Set(value As String)
            _StocktakeStockLocationName = value
            ' An empty string is not Nothing, so it still sets both flags.
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

End Class

End Namespace
