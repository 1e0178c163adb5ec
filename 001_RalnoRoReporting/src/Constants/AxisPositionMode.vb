' Two ways to place axis values: between the ticks or on them.
Namespace Constants

	Public Enum AxisPositionMode
		BetweenTicks
		OnTicks
	End Enum

End Namespace
