' Summary kinds a column can show; Avg is fixed at 5, skipping 4.
Namespace Constants
	Public Enum ColumnSummaryType
		None
		Sum
        Count
		CountExclNull
		Avg = 5
	End Enum
End Namespace
