Namespace StockLocation_MoveHandlingUnit.Editor
''' <summary>
''' Add or Edit mode of the screen; GetState always sets exactly one of the two flags.
''' </summary>
Public Structure State

#Region " Property Fields "

    Private _Add As Boolean
    Private _Edit As Boolean


#End Region

#Region " Property Accessors "

    Public ReadOnly Property Add As Boolean
        Get
            Return _Add
        End Get

    End Property
    Public ReadOnly Property Edit As Boolean
        Get
            Return _Edit
        End Get

    End Property
#End Region

#Region " Constructors "

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
        _Add = Add
        _Edit = Edit


    End Sub

#End Region

End Structure
End Namespace
