Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details
''' <summary>
''' A fixed set of screen conditions. Every value is set in the constructor and is read-only after
''' that. Default(State) has every flag False.
''' </summary>
Public Structure State
''' <summary>
''' Each backing field is Private and is written only in the constructor, so every getter in this
''' structure returns exactly the argument that was passed at construction.
''' </summary>
Private _Add As Boolean
Public ReadOnly Property Add As Boolean
Get
Return _Add
End Get
End Property
Private _Edit As Boolean
Public ReadOnly Property Edit As Boolean
Get
Return _Edit
End Get
End Property
''' <summary>
''' The structure works nothing out for this flag or any other; it stores the caller's Boolean as
''' given, so the meaning comes entirely from whoever builds the value.
''' </summary>
Private _ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient As Boolean
Public ReadOnly Property ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient As Boolean
Get
Return _ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient
End Get
End Property
''' <summary>
''' Most flags are phrased as an absence (HasNo…, IsNot…), so a caller must pass True when the thing
''' is missing; passing the positive condition silently inverts the screen's behaviour.
''' </summary>
Private _HasNoAssetTypeIDFilter As Boolean
Public ReadOnly Property HasNoAssetTypeIDFilter As Boolean
Get
Return _HasNoAssetTypeIDFilter
End Get
End Property
Private _HasNoConsignmentClientID As Boolean
Public ReadOnly Property HasNoConsignmentClientID As Boolean
Get
Return _HasNoConsignmentClientID
End Get
End Property
Private _HasNoForeignAssetActionTextIDFilter As Boolean
Public ReadOnly Property HasNoForeignAssetActionTextIDFilter As Boolean
Get
Return _HasNoForeignAssetActionTextIDFilter
End Get
End Property
Private _HasNoForeignAssetDecisionID As Boolean
Public ReadOnly Property HasNoForeignAssetDecisionID As Boolean
Get
Return _HasNoForeignAssetDecisionID
End Get
End Property
Private _HasNoGridData As Boolean
Public ReadOnly Property HasNoGridData As Boolean
Get
Return _HasNoGridData
End Get
End Property
''' <summary>
''' Unlike its neighbours, this flag is phrased positively, so True here means the ID is present.
''' </summary>
Private _HasServiceContractID As Boolean
Public ReadOnly Property HasServiceContractID As Boolean
Get
Return _HasServiceContractID
End Get
End Property
Private _IsGridDirty As Boolean
Public ReadOnly Property IsGridDirty As Boolean
Get
Return _IsGridDirty
End Get
End Property
Private _IsNotRepatriation As Boolean
Public ReadOnly Property IsNotRepatriation As Boolean
Get
Return _IsNotRepatriation
End Get
End Property
	''' <summary>
	''' The eleven Boolean parameters are positional and all the same type, so swapping two of them
	''' still compiles; keep the call order matching this list.
	''' </summary>
	Public Sub New(Add As Boolean, Edit As Boolean, ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient As Boolean, HasNoAssetTypeIDFilter As Boolean, HasNoConsignmentClientID As Boolean, HasNoForeignAssetActionTextIDFilter As Boolean, HasNoForeignAssetDecisionID As Boolean, HasNoGridData As Boolean, HasServiceContractID As Boolean, IsGridDirty As Boolean, IsNotRepatriation As Boolean)
' The Me._ prefix is required because each parameter has the same name as a property; VB is
' case-insensitive, so writing Add = Add would just assign the parameter to itself and leave the
' field False.
Me._Add = Add
Me._Edit = Edit
Me._ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient = ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient
Me._HasNoAssetTypeIDFilter = HasNoAssetTypeIDFilter
Me._HasNoConsignmentClientID = HasNoConsignmentClientID
Me._HasNoForeignAssetActionTextIDFilter = HasNoForeignAssetActionTextIDFilter
Me._HasNoForeignAssetDecisionID = HasNoForeignAssetDecisionID
Me._HasNoGridData = HasNoGridData
Me._HasServiceContractID = HasServiceContractID
Me._IsGridDirty = IsGridDirty
' Because State is a value type, each assignment or ByVal pass copies all eleven flags, and no
' shown member changes a copy afterwards.
Me._IsNotRepatriation = IsNotRepatriation
	End Sub
End Structure
End Namespace
