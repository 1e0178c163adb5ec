Namespace Constants
    ''' <summary>
    ''' Comparison of a conditional formatting rule; InternalReportHelper.GetFormattingRule maps
    ''' each to the report filter operator.
    ''' </summary>
    Public Enum FormattingRuleOperator
        Equal
        GreaterThan
        GreaterOrEqual
        LessThan
        LessOrEqual
    End Enum
End Namespace
