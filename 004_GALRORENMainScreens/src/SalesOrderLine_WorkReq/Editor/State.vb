' Holds twelve Boolean flags describing the editor's situation, such as add versus edit, whether a
' sales order line ID or suggested stock cage is present, gas regulator checks, and which check-in
' answers are not required. Every flag is a read-only property set only by the constructor, so a
' State cannot change once built. A State created without the constructor has every flag False.
Option Explicit On
Option Strict On

Namespace SalesOrderLine_WorkReq.Editor
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property HasNoSalesOrderLineID As Boolean
	Public ReadOnly Property HasPrevNoOfCaps As Boolean
	Public ReadOnly Property HasSalesOrderLineID As Boolean
	Public ReadOnly Property HasSuggestedStockCageStockLocationID As Boolean
	Public ReadOnly Property IsGasRegulator As Boolean
	Public ReadOnly Property IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean
	Public ReadOnly Property IsNotCleanAtCheckInReq As Boolean
	Public ReadOnly Property IsNotNoOfCapsReq As Boolean
	Public ReadOnly Property IsNotRepairAtCheckInReq As Boolean
	Public ReadOnly Property IsNotReverseRepairReq As Boolean

	''' <summary>
	''' Arguments are positional, so callers must pass them in declaration order. Paired flags such
	''' as HasSalesOrderLineID and HasNoSalesOrderLineID are stored separately and are not checked
	''' against each other. The parameters share the properties' names, which is why each assignment
	''' needs the Me. prefix.
	''' </summary>
	Public Sub New(ByVal Add As Boolean, _
			ByVal Edit As Boolean, _
			ByVal HasNoSalesOrderLineID As Boolean, _
			ByVal HasPrevNoOfCaps As Boolean, _
			ByVal HasSalesOrderLineID As Boolean, _
			ByVal HasSuggestedStockCageStockLocationID As Boolean, _
			ByVal IsGasRegulator As Boolean, _
			ByVal IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean, _
			ByVal IsNotCleanAtCheckInReq As Boolean, _
			ByVal IsNotNoOfCapsReq As Boolean, _
			ByVal IsNotRepairAtCheckInReq As Boolean, _
			ByVal IsNotReverseRepairReq As Boolean)
		Me.Add = Add
		Me.Edit = Edit
		Me.HasNoSalesOrderLineID = HasNoSalesOrderLineID
		Me.HasPrevNoOfCaps = HasPrevNoOfCaps
		Me.HasSalesOrderLineID = HasSalesOrderLineID
		Me.HasSuggestedStockCageStockLocationID = HasSuggestedStockCageStockLocationID
		Me.IsGasRegulator = IsGasRegulator
		Me.IsGasRegulatorAndNotStockCageStockLocationName_IsInternal = IsGasRegulatorAndNotStockCageStockLocationName_IsInternal
		Me.IsNotCleanAtCheckInReq = IsNotCleanAtCheckInReq
		Me.IsNotNoOfCapsReq = IsNotNoOfCapsReq
		Me.IsNotRepairAtCheckInReq = IsNotRepairAtCheckInReq
		Me.IsNotReverseRepairReq = IsNotReverseRepairReq
	End Sub
End Structure
End Namespace
