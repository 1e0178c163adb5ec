' Column kinds, from buttons and checkboxes to text, masks, separators and images.
Namespace Constants
	Public Enum ColumnType
		ButtonColumn
		CheckboxColumn
		ComboboxColumn
		DateColumn
		DateTimeColumn
		DropDownButtonColumn
		TimeColumn
		TextColumn
		MaskedColumn
		SeparatorColumn
		ImageColumn
	End Enum
End Namespace
