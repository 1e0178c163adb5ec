Namespace Controls.ListBoxes

    ''' <summary>
    ''' How many items of a ListBox can be selected at once; screens set ListBox.SelectionMode from it.
    ''' All three names select several items (extended selection with Ctrl/Shift).
    ''' </summary>
    Public Enum SelectionMode
        MultiExtended = System.Windows.Forms.SelectionMode.MultiExtended
        Multiple = MultiExtended
        Many = MultiExtended
    End Enum

End Namespace
