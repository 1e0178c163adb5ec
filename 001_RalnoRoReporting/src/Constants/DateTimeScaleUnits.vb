' Date-time scale units numbered by size, seconds 1 to years 6, Auto 0.
Namespace Constants
	Public Enum DateTimeScaleUnits
		Auto
		Days = 4
		Hours = 3
		Minutes = 2
		Months = 5
		Seconds = 1
		Years = 6
    End Enum
End Namespace
