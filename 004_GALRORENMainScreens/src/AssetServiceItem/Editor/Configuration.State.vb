Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Controls
Imports Telerik.WinControls.Data

Namespace AssetServiceItem.Editor

	''' <summary>
	''' Immutable snapshot of the step's status flags. Every property is read-only and set only in
	''' the constructor. A default State has every flag False, Add and Edit included.
	''' </summary>
	Public Structure State

		''' <summary>
		''' Read-only auto-properties get a hidden backing field that only the constructor or an
		''' initializer may write. Once a State exists, no other code can change a flag, so a change
		''' means building a new State.
		''' </summary>
		Public ReadOnly Property Add As Boolean
		''' <summary>
		''' Add and Edit are stored as two independent inputs. Nothing here stops both being True or
		''' both being False, so any rule about which mode applies must be kept by the caller.
		''' </summary>
		Public ReadOnly Property Edit As Boolean
		''' <summary>
		''' Flags whose names join conditions with And or Or are stored exactly as passed, not
		''' computed from the simpler flags beside them. They stay consistent only if the caller
		''' derives them that way.
		''' </summary>
		Public ReadOnly Property HasNoCompositeFailureCode As Boolean
		Public ReadOnly Property HasNoNextAssetServiceItemID As Boolean
		Public ReadOnly Property HasNoPrevAssetServiceItemID As Boolean
		Public ReadOnly Property HasNoSoftwareCode As Boolean
		Public ReadOnly Property HasSoftwareCodeandHasNoSoftwareCode As Boolean
		Public ReadOnly Property IsCannibalisePartsReqAndHasNoCannibaliseParts As Boolean
		Public ReadOnly Property IsCompositeCriticalFailAndHasNoNotes As Boolean
		Public ReadOnly Property IsDestructionApproved As Boolean
		Public ReadOnly Property IsDispatchApproved As Boolean
		Public ReadOnly Property IsNotCriticalFailOrIsNotAutoDestructionApprovedOrIsNotCannibaliseParts As Boolean
		''' <summary>
		''' IsNotFail and IsNotPass are separate values rather than negations of each other. Nothing
		''' ties them together, so any of the four True/False combinations can be held.
		''' </summary>
		Public ReadOnly Property IsNotFail As Boolean
		Public ReadOnly Property IsNotPass As Boolean
		Public ReadOnly Property IsNotProcessed As Boolean
		Public ReadOnly Property IsNotRepairable As Boolean
		Public ReadOnly Property IsNotSIMRecoveryOrReplacement As Boolean
		''' <summary>
		''' IsNotTestResultDiff is likewise not computed from IsTestResultDiff. A caller passing
		''' True for both gets both back unchanged.
		''' </summary>
		Public ReadOnly Property IsNotTestResultDiff As Boolean
		Public ReadOnly Property IsProcessingLocked As Boolean
		Public ReadOnly Property IsRepairableAndIsFailAndHasNoRepairSucessYNAswer As Boolean
		Public ReadOnly Property IsSIMIMEINoReqAndHasNoSIMIMEINo As Boolean
		Public ReadOnly Property IsTestResultDiff As Boolean
		''' <summary>
		''' IsTestResultDiff being True does not set these two compound flags. For example, if a
		''' caller passes IsTestResultDiff True and IsTestResultDiffAndHasNoPreTestResult False, the
		''' State reports exactly that pair.
		''' </summary>
		Public ReadOnly Property IsTestResultDiffAndHasNoPostTestResult As Boolean
		Public ReadOnly Property IsTestResultDiffAndHasNoPreTestResult As Boolean
		Public ReadOnly Property IsTransferred As Boolean
		''' <summary>
		''' Because State is a Structure, assigning it to another variable copies all twenty-six
		''' flags. The inherited ValueType.Equals compares two States field by field.
		''' </summary>
		Public ReadOnly Property NotIsTestResultDiffAndHasNoCompositeFailureCode As Boolean

		''' <summary>
		''' All parameters are Boolean and positional, so swapping two arguments still compiles and
		''' silently swaps the flags. Keep callers in the same order as this list.
		''' </summary>
		Public Sub New(
			Add As Boolean,
			Edit As Boolean,
			HasNoCompositeFailureCode As Boolean,
			HasNoNextAssetServiceItemID As Boolean,
			HasNoPrevAssetServiceItemID As Boolean,
			HasNoSoftwareCode As Boolean,
			HasSoftwareCodeandHasNoSoftwareCode As Boolean,
			IsCannibalisePartsReqAndHasNoCannibaliseParts As Boolean,
			IsCompositeCriticalFailAndHasNoNotes As Boolean,
			IsDestructionApproved As Boolean,
			IsDispatchApproved As Boolean,
			IsNotCriticalFailOrIsNotAutoDestructionApprovedOrIsNotCannibaliseParts As Boolean,
			IsNotFail As Boolean,
			IsNotPass As Boolean,
			IsNotProcessed As Boolean,
			IsNotRepairable As Boolean,
			IsNotSIMRecoveryOrReplacement As Boolean,
			IsNotTestResultDiff As Boolean,
			IsProcessingLocked As Boolean,
			IsRepairableAndIsFailAndHasNoRepairSucessYNAswer As Boolean,
			IsSIMIMEINoReqAndHasNoSIMIMEINo As Boolean,
			IsTestResultDiff As Boolean,
			IsTestResultDiffAndHasNoPostTestResult As Boolean,
			IsTestResultDiffAndHasNoPreTestResult As Boolean,
			IsTransferred As Boolean,
			NotIsTestResultDiffAndHasNoCompositeFailureCode As Boolean
		)

			' Me. is required because each parameter shadows the property of the same name.
			' Without it, the line assigns the parameter to itself and the property stays False.
			Me.Add = Add
			' Each assignment writes its own backing field, so the order of these lines has no
			' effect. What matters is that every property is assigned here, because one left out
			' silently keeps its default False.
			Me.Edit = Edit
			Me.HasNoCompositeFailureCode = HasNoCompositeFailureCode
			Me.HasNoNextAssetServiceItemID = HasNoNextAssetServiceItemID
			Me.HasNoPrevAssetServiceItemID = HasNoPrevAssetServiceItemID
			Me.HasNoSoftwareCode = HasNoSoftwareCode
			Me.HasSoftwareCodeandHasNoSoftwareCode = HasSoftwareCodeandHasNoSoftwareCode
			Me.IsCannibalisePartsReqAndHasNoCannibaliseParts = IsCannibalisePartsReqAndHasNoCannibaliseParts
			Me.IsCompositeCriticalFailAndHasNoNotes = IsCompositeCriticalFailAndHasNoNotes
			Me.IsDestructionApproved = IsDestructionApproved
			Me.IsDispatchApproved = IsDispatchApproved
			' The Or-style name is a stored input and is not evaluated here. Passing False makes
			' this property False whatever the other flags hold.
			Me.IsNotCriticalFailOrIsNotAutoDestructionApprovedOrIsNotCannibaliseParts = IsNotCriticalFailOrIsNotAutoDestructionApprovedOrIsNotCannibaliseParts
			Me.IsNotFail = IsNotFail
			Me.IsNotPass = IsNotPass
			Me.IsNotProcessed = IsNotProcessed
			Me.IsNotRepairable = IsNotRepairable
			Me.IsNotSIMRecoveryOrReplacement = IsNotSIMRecoveryOrReplacement
			Me.IsNotTestResultDiff = IsNotTestResultDiff
			Me.IsProcessingLocked = IsProcessingLocked
			Me.IsRepairableAndIsFailAndHasNoRepairSucessYNAswer = IsRepairableAndIsFailAndHasNoRepairSucessYNAswer
			Me.IsSIMIMEINoReqAndHasNoSIMIMEINo = IsSIMIMEINoReqAndHasNoSIMIMEINo
			Me.IsTestResultDiff = IsTestResultDiff
			Me.IsTestResultDiffAndHasNoPostTestResult = IsTestResultDiffAndHasNoPostTestResult
			Me.IsTestResultDiffAndHasNoPreTestResult = IsTestResultDiffAndHasNoPreTestResult
			Me.IsTransferred = IsTransferred
			' After this line every property holds its argument. New does no validation, so it
			' accepts any combination of the twenty-six Booleans.
			Me.NotIsTestResultDiffAndHasNoCompositeFailureCode = NotIsTestResultDiffAndHasNoCompositeFailureCode

		End Sub

	End Structure

End Namespace
