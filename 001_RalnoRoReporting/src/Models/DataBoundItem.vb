Namespace Models

    ''' <summary>
    ''' ConditionalFormattingRules defaults to Nothing, not an empty list, so check it before
    ''' iterating. Presentation is created for each item, and Type defaults to String.
    ''' </summary>
    Friend Class DataBoundItem
        Implements Interfaces.IDataItem

        ''' <summary>
        ''' This name of the Field in the DataSource
        ''' </summary>
        Friend Property Field As String = Nothing
        ''' <summary>
        ''' The underlying Data Type the Data not Display Type
        ''' ie Numeric, etc
        ''' </summary>
        Friend Property Type As Type = GetType(String) Implements Interfaces.IDataItem.Type
        Friend Property Format As String = Nothing Implements Interfaces.IDataItem.Format
        ''' <summary>
        ''' The Formatting to apply for this bound Item
        ''' </summary>
        ''' <value>Presentation settings</value>
        ''' <returns>Presentation Settings</returns>
        Friend Property Presentation As PresentationItem = New PresentationItem Implements Interfaces.IDataItem.Presentation
        ''' <summary>
        ''' An array of Conditional Formatting Rules and matching presentations
        ''' that are applied to this bound item
        ''' </summary>
        ''' <value>Array of Rules</value>
        ''' <returns>Array of Rules</returns>
        Friend Property ConditionalFormattingRules As List(Of ConditionalFormattingRule) = Nothing Implements Interfaces.IDataItem.ConditionalFormattingRules
        ''' <summary>
        ''' An empty string, not Nothing, when unset.
        ''' </summary>
        Friend Property Prefix As String = ""

    End Class
End Namespace
