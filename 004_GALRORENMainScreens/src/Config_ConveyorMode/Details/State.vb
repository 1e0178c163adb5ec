' Holds a snapshot of nine Boolean flags for the screen; each is set once by the constructor and
' then only read, so a changed condition needs a new State.
Option Explicit On
Option Infer Off
Option Strict On

Namespace Config_ConveyorMode.Details

Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property IsNotCheckIn As Boolean
  Public ReadOnly Property IsNotDispatchPalletReSort As Boolean
  Public ReadOnly Property IsNotDispatchPick As Boolean
  Public ReadOnly Property IsNotPostCheckInReSort As Boolean
  Public ReadOnly Property IsNotStocktakeResort As Boolean
  Public ReadOnly Property IsNotTHN As Boolean
  Public ReadOnly Property IsTHN As Boolean

  ''' <summary>
  ''' Arguments map by position onto the properties; IsTHN and IsNotTHN are stored as given, with no
  ''' check that they differ.
  ''' </summary>
  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotCheckIn As Boolean, ByVal IsNotDispatchPalletReSort As Boolean, ByVal IsNotDispatchPick As Boolean, ByVal IsNotPostCheckInReSort As Boolean, ByVal IsNotStocktakeResort As Boolean, ByVal IsNotTHN As Boolean, ByVal IsTHN As Boolean)
    ' Sets the implicit underscore-prefixed backing fields, which read-only auto-properties allow
    ' only inside a constructor.
    Me._Add = Add
    Me._Edit = Edit
    Me._IsNotCheckIn = IsNotCheckIn
    Me._IsNotDispatchPalletReSort = IsNotDispatchPalletReSort
    Me._IsNotDispatchPick = IsNotDispatchPick
    Me._IsNotPostCheckInReSort = IsNotPostCheckInReSort
    Me._IsNotStocktakeResort = IsNotStocktakeResort
    Me._IsNotTHN = IsNotTHN
    Me._IsTHN = IsTHN
  End Sub

End Structure

End Namespace
