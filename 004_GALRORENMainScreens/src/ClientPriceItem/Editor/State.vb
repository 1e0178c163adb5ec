Namespace ClientPriceItem.Editor

    ''' <summary>
    ''' Holds flags of what the user interface can do depending on the current level of action
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure State

        ''' <summary>
        ''' Values are fixed at construction. The default State has both Add and Edit False.
        ''' </summary>
        Public Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub

        Private _Add As Boolean
        ''' <summary>
        ''' Can this screen be used to add new information? If set to false, some other information is being edited.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property

        Private _Edit As Boolean
        ''' <summary>
        ''' Are we able to edit the current record or add a new one? Always true after record is saved or deleted.
        ''' </summary>
        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property
    End Structure

End Namespace
