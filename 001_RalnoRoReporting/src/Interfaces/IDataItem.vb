Namespace Interfaces
    ''' <summary>
    ''' A cell value of a list or grid, bound (Models.DataBoundItem) or fixed
    ''' (Models.NonDataBoundItem), with its type, format and presentation.
    ''' </summary>
    Friend Interface IDataItem
        Property Type As Type
        Property Format As String
        Property Presentation As Models.PresentationItem
        Property ConditionalFormattingRules As List(Of Models.ConditionalFormattingRule)
    End Interface
End Namespace
