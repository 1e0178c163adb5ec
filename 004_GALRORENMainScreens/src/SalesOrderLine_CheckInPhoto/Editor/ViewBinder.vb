' Written for SalesOrderLine_CheckInPhoto.Editor (its DataBinder inherits ViewBinder, which stands nowhere
' else): the base of an editor's data binder, holding the members that DataBinder overrides and
' Configuration/BusinessLogic call.
Namespace SalesOrderLine_CheckInPhoto.Editor

Public MustInherit Class ViewBinder

	''' <summary>Fills the screen's controls from its data.</summary>
	Public MustOverride Sub RefreshControls()

	''' <summary>Sets the controls' starting values.</summary>
	Public MustOverride Sub SetControlInitialValues()

	''' <summary>Checks the fields before a save; False stops the save.</summary>
	Public MustOverride Function Main_PreSave() As Boolean

	''' <summary>Saves the fields; returns whether the save succeeded.</summary>
	Public MustOverride Function Main_Save() As Boolean

End Class

End Namespace
