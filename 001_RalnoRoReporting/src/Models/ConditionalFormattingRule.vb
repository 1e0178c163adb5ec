Namespace Models
    ''' <summary>
    ''' Field and Condition start as Nothing and the operator as Equal; Presentation has no default,
    ''' unlike DataBoundItem.
    ''' </summary>
    Friend Class ConditionalFormattingRule

        Friend Property Field As String = Nothing
        Friend Property FilterOperator As Constants.FormattingRuleOperator = RalnoRo.Reporting.Constants.FormattingRuleOperator.Equal
        Friend Property Condition As String = Nothing
        ''' <summary>
        ''' If the condition is TRUE, this will be the formatting to apply
        ''' </summary>
        ''' <value>Presentation settings</value>
        ''' <returns>Presentation settings</returns>
        Friend Property Presentation As PresentationItem

    End Class
End Namespace
