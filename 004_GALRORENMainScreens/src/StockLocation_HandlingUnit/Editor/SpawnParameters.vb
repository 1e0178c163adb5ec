' Carries the values an editor is opened with, and records in HasSpawnCallValue whether any of
' them was supplied. The flag is raised by setting ConsignmentClientID, LocationID or
' ParentStockLocationID to a value, or IsInternal to True. Setting those back to Nothing or False
' never lowers it, so it stays True until it is assigned False directly.
' HasVisibleFilterSpawnCallValue is a plain stored flag that no setter here changes.
Namespace StockLocation_HandlingUnit.Editor

Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Sub New()
  End Sub

#Region " Main Interface "
  ''' <summary>
  ''' Starts False and changes only through its property, either directly or as a side effect of the
  ''' value setters below.
  ''' </summary>
  Private _HasSpawnCallValue As Boolean = False
  ' <auto-method-insert type="public" property="HasSpawnCallValue as boolean" readonly="No" />
  Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Get
      Return _HasSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasSpawnCallValue = value
    End Set
  End Property

#End Region

#Region " Visible Filter Interface "

  Private _HasVisibleFilterSpawnCallValue As Boolean = False
  ' <auto-method-insert type="public" property="HasVisibleFilterSpawnCallValue as boolean" readonly="No" />
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    Get
      Return _HasVisibleFilterSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasVisibleFilterSpawnCallValue = value
    End Set
  End Property


  Private _ConsignmentClientID As Integer? = Nothing
  ' <auto-method-insert type="public" property="ConsignmentClientID as Integer?" readonly="No" />
  Public Property ConsignmentClientID As Integer?
    Get
      Return _ConsignmentClientID
    End Get
    Set(ByVal value As Integer?)
      _ConsignmentClientID = value
      If (value IsNot Nothing) Then Me.HasSpawnCallValue = True
    End Set
  End Property

  ''' <summary>
  ''' Starts as False rather than Nothing, so a caller reading it sees False when nothing was passed
  ''' in.
  ''' </summary>
  Private _IsInternal As Boolean? = False
  ' <auto-method-insert type="public" property="IsInternal as Boolean?" readonly="No" />
  Public Property IsInternal As Boolean?
    Get
      Return _IsInternal
    End Get
    Set(ByVal value As Boolean?)
      _IsInternal = value
      ' Both a value and True are needed here: assigning False or Nothing still stores the value
      ' but leaves HasSpawnCallValue as it was.
      If (value IsNot Nothing) Then If (value) Then Me.HasSpawnCallValue = True
    End Set
  End Property

  Private _LocationID As Integer? = Nothing
  ' <auto-method-insert type="public" property="LocationID as Integer?" readonly="No" />
  Public Property LocationID As Integer?
    Get
      Return _LocationID
    End Get
    Set(ByVal value As Integer?)
      _LocationID = value
      If (value IsNot Nothing) Then Me.HasSpawnCallValue = True
    End Set
  End Property

  Private _ParentStockLocationID As Integer? = Nothing
  ' <auto-method-insert type="public" property="ParentStockLocationID as Integer?" readonly="No" />
  Public Property ParentStockLocationID As Integer?
    Get
      Return _ParentStockLocationID
    End Get
    Set(ByVal value As Integer?)
      _ParentStockLocationID = value
      If (value IsNot Nothing) Then Me.HasSpawnCallValue = True
    End Set
  End Property

#End Region

End Class

End Namespace
