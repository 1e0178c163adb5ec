' Internal data expression kinds numbered from 1; the footer uses PageNumbering.
Namespace Constants

	Friend Enum ExpressionType
		BoundData = 1
		AggregatedSum
		AlternateSpacing
		PageNumbering
		DateTimeNow
		AggregatedCount
		AggregatedCountExclNull
		AggregatedAverage
		NoAggregate
	End Enum
End Namespace
