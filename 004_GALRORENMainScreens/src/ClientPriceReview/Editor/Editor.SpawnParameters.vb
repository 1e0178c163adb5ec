Namespace ClientPriceReview.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    'These properties define whether spawn parameters have been passed to this screen by their corisponding ID's
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Neither setter in this class changes this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    'These spawn parameters may be set with a parent id value for relationship filtering.
    Private _ClientID As Integer? = Nothing
    ''' <summary>
    ''' Setting a value raises HasSpawnCallValue. Setting Nothing never lowers it, so the flag stays
    ''' True once any value has been passed.
    ''' </summary>
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID=value
            ' The flag is shared with ClientPriceReviewID, so it does not say which parameter was
            ' passed.
            If value.HasValue Then HasSpawnCallValue=True
        End Set
    End Property

    'These spawn parameters define a target id for the current screen to display - set for the initial screen execution
    Private _ClientPriceReviewID As Integer? = Nothing
    Public Property ClientPriceReviewID As Integer?
        Get
            Return _ClientPriceReviewID
        End Get
        Set(value As Integer?)
            _ClientPriceReviewID=value
            If value.HasValue Then HasSpawnCallValue=True
        End Set
    End Property
End Class
End Namespace
