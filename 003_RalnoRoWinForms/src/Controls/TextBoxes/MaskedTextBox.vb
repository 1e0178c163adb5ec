' Abstract base for masked boxes that wraps the Telerik control TelerikMaskedEditBox. It forwards
' appearance, mask and value properties to that control and converts the value to T. It re-raises
' the editor's TextChanged only while Settings.WFSV.IsSuppressEvents is off, so derived classes
' can rewrite text silently. ResetPrevText records the baseline that HasTextChanged compares
' against. Key handling clears the value on delete, blocks typing at MaxLength and turns Enter
' into EnterKeyPressed.
Namespace Controls.TextBoxes
Partial Public MustInherit Class MaskedTextBox(Of T)
    Inherits BaseTextBox

    Public Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EnterKeyPressed(ByVal sender As Object, ByVal e As KeyEventArgs)

    Friend Overrides ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
        Get
            Return TelerikMaskedEditBox
        End Get
    End Property

    Public Overrides Property BackColor As Color
        Get
            Return TelerikMaskedEditBox.BackColor
        End Get
        Set
            TelerikMaskedEditBox.BackColor = Value
        End Set
    End Property

    Public Overrides Property ForeColor As Color
        Get
            Return TelerikMaskedEditBox.ForeColor
        End Get
        Set
            TelerikMaskedEditBox.ForeColor = Value
        End Set
    End Property

    Public Overrides Property FormatString As String
        Get
            Return TelerikMaskedEditBox.Mask
        End Get
        Set
            TelerikMaskedEditBox.Mask = Value
        End Set
    End Property

    Public Overrides Property IsRequired As Boolean
        Get
            Return MyBase.IsRequired
        End Get
        Set(value As Boolean)
            MyBase.IsRequired = value
        End Set
    End Property

    Public Overloads Overrides Property Value As Object
        Get
            Return CType(TelerikMaskedEditBox.Value, T)
        End Get
        Set(ByVal value As Object)
            TelerikMaskedEditBox.Value = value
            ResetPrevText()
        End Set
    End Property

    ''' <summary>
    ''' The Value setter calls ResetPrevText, so only edits made after the last assignment count as
    ''' changes.
    ''' </summary>
    Public ReadOnly Property HasTextChanged As Boolean
        Get
            If TelerikMaskedEditBox.Text <> _prevText Then
                Return True
            End If

            Return False
        End Get
    End Property

    Public Property MaxLength As Integer
        Get
            ' MaxLength lives on the inner text box item, reached by casting the editor element to
            ' RadTextBoxElement. KeyDown compares the text length against it.
            Return CType(TelerikMaskedEditBox.MaskedEditBoxElement, Telerik.WinControls.UI.RadTextBoxElement).TextBoxItem.MaxLength
        End Get
        Set
            CType(TelerikMaskedEditBox.MaskedEditBoxElement, Telerik.WinControls.UI.RadTextBoxElement).TextBoxItem.MaxLength = Value
        End Set
    End Property

    Public Overrides Property Font As Font
        Get
            Return TelerikMaskedEditBox.Font
        End Get
        Set
            TelerikMaskedEditBox.Font = Value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        TelerikMaskedEditBox.Font = Helpers.StyleHelper.GetFont(8.25F, False, False)
        TelerikMaskedEditBox.NullText = ""
        TelerikMaskedEditBox.EnableNullValueInput = False
        ' With this setting, Value holds only the entered characters, without mask literals or the
        ' space prompt.
        TelerikMaskedEditBox.MaskedEditBoxElement.TextMaskFormat = MaskFormat.ExcludePromptAndLiterals
        TelerikMaskedEditBox.PromptChar = " "c
    End Sub

    Public Sub ResetPrevText()
        _prevText = TelerikMaskedEditBox.Text
    End Sub

    Private Sub TelerikMaskedEditBox_Click(sender As Object, e As MouseEventArgs) Handles TelerikMaskedEditBox.Click

        Settings.WFSV.LogUserActivity(String.Format("{0} Clicked", MyBase.Name))

    End Sub

    Private Sub MaskedEditBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TelerikMaskedEditBox.TextChanged
        If Settings.WFSV.IsSuppressEvents Then Return

        RaiseEvent TextChanged(Me, e)
    End Sub

    Private Sub MaskedEditBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TelerikMaskedEditBox.Enter
        ' Selecting everything on entry means the first keystroke replaces the whole content.
        TelerikMaskedEditBox.SelectAll()
    End Sub

    Private Sub MaskedEditBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TelerikMaskedEditBox.Leave
        TelerikMaskedEditBox.SelectAll()
    End Sub

    Protected Overrides Sub EditBox_GenericKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles TelerikMaskedEditBox.KeyDown

        MyBase.EditBox_GenericKeyDown(sender, e)

        If Not TelerikMaskedEditBox.ReadOnly Then
            If (e.KeyCode = Keys.Delete) Or (e.KeyCode = Keys.Back) Then

                ' The value is cleared to Nothing when the whole text is selected or only one
                ' non-period character remains, e.g. "5" or "5.". Deleting the last digit
                ' therefore leaves no value, and the key itself is suppressed.
                If TelerikMaskedEditBox.SelectionLength = TelerikMaskedEditBox.Text.Length Or TelerikMaskedEditBox.Text.Replace(".", String.Empty).Length = 1 Then
                    TelerikMaskedEditBox.Value = Nothing
                    e.SuppressKeyPress = True
                End If
            End If
        End If
        ' With the text at MaxLength, no modifier and no selection, every key except Home, End,
        ' Delete, Backspace, Left and Right is suppressed, so no more characters can be added.
        If TelerikMaskedEditBox.Text.Length = MaxLength Then

            If e.Modifiers = Keys.None Then

                If TelerikMaskedEditBox.SelectionLength = 0 Then
                    If (e.KeyCode <> Keys.Home) AndAlso (e.KeyCode <> Keys.End) AndAlso (e.KeyCode <> Keys.Delete) AndAlso (e.KeyCode <> Keys.Back) AndAlso (e.KeyCode <> Keys.Left) AndAlso (e.KeyCode <> Keys.Right) Then
                        e.SuppressKeyPress = True
                    End If

                End If
            End If
        End If

        ' Enter that no earlier handler has marked handled is marked here, the text is reselected,
        ' and EnterKeyPressed is raised with the original sender.
        If ({Keys.Enter}.Contains(e.KeyCode) And Not e.Handled) Then
            e.Handled = True
            TelerikMaskedEditBox.SelectAll()
            RaiseEvent EnterKeyPressed(sender, e)
        End If

    End Sub

    Public Overrides Sub ApplyFullAccess()
        MyBase.ApplyFullAccess()
        TelerikMaskedEditBox.ReadOnly = False
    End Sub

    ''' <summary>
    ''' Besides the base permission handling, this toggles the editor's ReadOnly, which the KeyDown
    ''' handlers check before editing.
    ''' </summary>
    Public Overrides Sub ApplyReadOnly()
        MyBase.ApplyReadOnly()
        TelerikMaskedEditBox.ReadOnly = True
    End Sub
End Class
End Namespace
