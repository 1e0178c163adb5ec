' Carries the optional filter values passed when the foreign asset decision review list is
' spawned. Each setter stores its value and, when a value is given, raises both HasSpawnCallValue
' and HasVisibleFilterSpawnCallValue. A caller can then tell whether any filter arrived without
' checking every field. The setters only ever raise these flags and never lower them, so clearing
' a filter back to Nothing leaves them True.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_ForeignAssetDecisionReview.List
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Properties"

''' <summary>
''' Both flags start False and change only through the filter setters or through direct assignment
''' via the interface properties.
''' </summary>
Private _HasSpawnCallValue As Boolean = False
Private _HasVisibleFilterSpawnCallValue As Boolean = False
Private _AssetModelID As System.Nullable(Of Integer) = Nothing
Private _AssetTypeID As System.Nullable(Of Integer) = Nothing
Private _ConsignmentClientID As System.Nullable(Of Integer) = Nothing
Private _ForeignAssetDecisionByUID As System.Nullable(Of Integer) = Nothing
Private _ForeignAssetDecisionDate As System.Nullable(Of Date) = Nothing
Private _ForeignAssetDecisionID As System.Nullable(Of Integer) = Nothing
''' <summary>
''' Starts at False rather than Nothing, and a False value does not count as a supplied filter.
''' </summary>
Private _IsLastForeignAssetDecision As System.Nullable(Of Boolean) = False


Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
Get
Return _HasSpawnCallValue
End Get
Set
_HasSpawnCallValue = value
End Set
End Property

Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
Get
Return _HasVisibleFilterSpawnCallValue
End Get
Set
_HasVisibleFilterSpawnCallValue = value
End Set
End Property

Public Property AssetModelID As System.Nullable(Of Integer)
Get
Return _AssetModelID
End Get
Set
_AssetModelID = value
' Example: setting 12 and then Nothing leaves the field empty, but both flags stay True.
If value.HasValue Then
	HasSpawnCallValue = True
End If
If value.HasValue Then
	HasVisibleFilterSpawnCallValue = True
End If
End Set
End Property

Public Property AssetTypeID As System.Nullable(Of Integer)
Get
Return _AssetTypeID
End Get
Set
_AssetTypeID = value
If value.HasValue Then
	HasSpawnCallValue = True
End If
If value.HasValue Then
	HasVisibleFilterSpawnCallValue = True
End If
End Set
End Property

Public Property ConsignmentClientID As System.Nullable(Of Integer)
Get
Return _ConsignmentClientID
End Get
Set
_ConsignmentClientID = value
If value.HasValue Then
	HasSpawnCallValue = True
End If
If value.HasValue Then
	HasVisibleFilterSpawnCallValue = True
End If
End Set
End Property

Public Property ForeignAssetDecisionByUID As System.Nullable(Of Integer)
Get
Return _ForeignAssetDecisionByUID
End Get
Set
_ForeignAssetDecisionByUID = value
If value.HasValue Then
	HasSpawnCallValue = True
End If
If value.HasValue Then
	HasVisibleFilterSpawnCallValue = True
End If
End Set
End Property

Public Property ForeignAssetDecisionDate As System.Nullable(Of Date)
Get
Return _ForeignAssetDecisionDate
End Get
Set
_ForeignAssetDecisionDate = value
If value.HasValue Then
	HasSpawnCallValue = True
End If
If value.HasValue Then
	HasVisibleFilterSpawnCallValue = True
End If
End Set
End Property

Public Property ForeignAssetDecisionID As System.Nullable(Of Integer)
Get
Return _ForeignAssetDecisionID
End Get
Set
_ForeignAssetDecisionID = value
If value.HasValue Then
	HasSpawnCallValue = True
End If
If value.HasValue Then
	HasVisibleFilterSpawnCallValue = True
End If
End Set
End Property

Public Property IsLastForeignAssetDecision As System.Nullable(Of Boolean)
Get
Return _IsLastForeignAssetDecision
End Get
Set
_IsLastForeignAssetDecision = value
' Only an explicit True raises the flags. False and Nothing both leave them unchanged, unlike the
' other filters, where any value counts.
If value.HasValue AndAlso value.GetValueOrDefault Then
	HasSpawnCallValue = True
End If
If value.HasValue AndAlso value.GetValueOrDefault Then
	HasVisibleFilterSpawnCallValue = True
End If
End Set
End Property


#End Region 'Properties

End Class
End Namespace
