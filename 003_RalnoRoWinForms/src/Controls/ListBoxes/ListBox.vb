Imports Telerik.WinControls.UI

Namespace Controls.ListBoxes

    ''' <summary>
    ''' A list of text items (file paths, names) that can take drops; read-only stops changes.
    ''' </summary>
    Public Class ListBox
        Inherits Base.BaseControl

        ''' <summary>
        ''' The list fills the control and is Friend, so other classes in this assembly can reach
        ''' the Telerik list directly.
        ''' </summary>
        Friend ReadOnly TelerikListControl As New RadListControl With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(TelerikListControl)
            Dock = DockStyle.Fill
            ' Files dropped from the desktop land on the inner list: each path becomes an item, then the list's DragDrop is raised.
            AddHandler TelerikListControl.ListControl.DragEnter, Sub(s, e) e.Effect = If(e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso Not IsReadOnly, DragDropEffects.Copy, DragDropEffects.None)
            ' The handler is on the inner ListControl, the same element as the DragEnter check
            ' above. Each dropped path becomes one item, in the order of the drop: dropping a.txt
            ' and b.txt adds two items with those full paths as their text.
            AddHandler TelerikListControl.ListControl.DragDrop, Sub(s, e)
                                                                     ' The DragEnter check allowed only FileDrop data, so
                                                                     ' the data here is read as an array of paths.
                                                                     For Each filePath In CType(e.Data.GetData(DataFormats.FileDrop), String())
                                                                         AddItem(filePath)
                                                                     Next
                                                                     ' OnDragDrop runs after the paths are added, so
                                                                     ' handlers of this control's DragDrop already see
                                                                     ' them in Items.
                                                                     OnDragDrop(e)
                                                                 End Sub
        End Sub

        Friend Overrides ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
            Get
                Return TelerikListControl
            End Get
        End Property

        ''' <summary>Set by a drag handler to drop the next drop event.</summary>
        Public Property IsCancelDragEvent As Boolean

        ''' <summary>The file items (FileRefID or Nothing, full path, sub type), kept in each list item's DataBoundItem.</summary>
        Public ReadOnly Property Items As IEnumerable(Of ListBoxItem)
            Get
                ' The Select is lazy, so each enumeration reads the current list again. Items
                ' added through AddItem always carry a ListBoxItem.
                Return TelerikListControl.Items.Select(Function(i) CType(i.DataBoundItem, ListBoxItem))
            End Get
        End Property

        Public Property SelectionMode As System.Windows.Forms.SelectionMode
            Get
                Return TelerikListControl.SelectionMode
            End Get
            Set(value As System.Windows.Forms.SelectionMode)
                TelerikListControl.SelectionMode = value
            End Set
        End Property

        Public Overrides Property AllowDrop As Boolean
            Get
                Return TelerikListControl.AllowDrop
            End Get
            Set(value As Boolean)
                ' AllowDrop is set on three levels: the RadListControl, its inner ListControl
                ' where the drag handlers listen, and the base control. The getter reads only the
                ' first.
                TelerikListControl.AllowDrop = value
                TelerikListControl.ListControl.AllowDrop = value
                MyBase.AllowDrop = value
            End Set
        End Property

        Public Sub AddItem(text As String)
            ' The item's value is the count before adding, so values run 0, 1, 2 in add order. For
            ' example, the third item gets 2. A new item has no FileRefID and a sub type of 0.
            TelerikListControl.Items.Add(New RadListDataItem(text, TelerikListControl.Items.Count) With {.DataBoundItem = New ListBoxItem(Nothing, text, 0)})
        End Sub

        ''' <summary>Removes every item.</summary>
        Public Sub ClearUnbound()
            ' After this, numbering from AddItem starts again at 0.
            TelerikListControl.Items.Clear()
        End Sub

        Public Overrides Property ForeColor As Color
            Get
                Return TelerikListControl.ListControl.ForeColor
            End Get
            Set(value As Color)
                ' Colors go to the inner ListControl, the part that shows the items.
                TelerikListControl.ListControl.ForeColor = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return TelerikListControl.ListControl.BackColor
            End Get
            Set(value As Color)
                ' Transparent and Empty are ignored, so the list keeps its last real color, and
                ' the getter then returns that color rather than the one that was passed in.
                If value = Color.Transparent OrElse value = Color.Empty Then Exit Property
                TelerikListControl.ListControl.BackColor = value
            End Set
        End Property

    End Class

End Namespace
