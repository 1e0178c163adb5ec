' Wraps a Telerik editor box as a plain text input, and most of its properties pass straight
' through to that inner box. The control's own events report text changes, validation and Enter
' presses. For single-line boxes, text read through Value has unusual characters removed and is
' trimmed. Setting Value also stores the text as the baseline that HasValueChanged and
' HasTextChanged compare against. A flag that is raised on each text change and cleared on focus
' decides whether Enter raises EnterKeyPressed.
Imports RalnoRo.WinForms.Interfaces
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports System.Windows.Forms
Imports System.ComponentModel
Imports RalnoRo.WinForms.Helpers

Namespace Controls.TextBoxes

    Public Class NonMaskedTextBox
        Inherits BaseTextBox
        Implements IManualResize

        ''' <summary>
        ''' Set True by every text change, even a suppressed one. Cleared on focus and after Enter
        ''' raises EnterKeyPressed, so Enter fires that event again only after new typing, unless
        ''' IsFilter is set.
        ''' </summary>
        Protected _hasChanged As Boolean

#Region "Events"

        ''' <summary>
        ''' TextChanged is raised with this control as sender, and not while
        ''' Settings.WFSV.IsSuppressEvents is set. Validated is raised with the inner editor box as
        ''' sender and Nothing as arguments, on leaving the box and on a Tab or Enter preview.
        ''' </summary>
        Public Shadows Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Public Shadows Event Validated(ByVal sender As Object, ByVal e As EventArgs)
        Public Event EnterKeyPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

#End Region

#Region "Properties"

        Private _isPassword As Boolean = False
        Friend Overrides ReadOnly Property TelerikControl As RadControl
            Get
                Return Me.TelerikEditBox
            End Get
        End Property


        Public Property IsPassword As Boolean
            Get
                Return _isPassword
            End Get
            Set(value As Boolean)
                _isPassword = value
                If _isPassword Then
                    TelerikEditBox.PasswordChar = "*"
                Else
                    ' The null character turns password masking off.
                    TelerikEditBox.PasswordChar = Convert.ToChar(0)
                End If
            End Set
        End Property

        Public Overloads Property Name As String
            Get
                Return TelerikEditBox.Name
            End Get
            Set(ByVal value As String)
                TelerikEditBox.Name = value
            End Set
        End Property
        Public Overloads Overrides Property BackColor As Drawing.Color
            Get
                Return TelerikEditBox.BackColor
            End Get
            Set(ByVal value As Drawing.Color)
                TelerikEditBox.BackColor = value
            End Set
        End Property
        Public Overloads Overrides Property ForeColor As Drawing.Color
            Get
                Return TelerikEditBox.ForeColor
            End Get
            Set(ByVal value As Drawing.Color)
                TelerikEditBox.ForeColor = value
            End Set
        End Property

        Public Property [MaxLength] As Integer
            Get
                Return Me.TelerikEditBox.MaxLength
            End Get
            Set(ByVal value As Integer)
                Me.TelerikEditBox.MaxLength = value
            End Set
        End Property

        Public Overloads Overrides Property [Font] As Font
            Get
                Return Me.TelerikEditBox.Font
            End Get
            Set(ByVal value As Font)
                Me.TelerikEditBox.Font = value
            End Set
        End Property

        Public Overrides Property Value() As Object
            Get
                ' Reading goes through CleanContents, so a blank or whitespace-only box reads as
                ' Nothing rather than an empty string.
                Return CleanContents(Me.TelerikEditBox.Text)
            End Get
            Set(ByVal value As Object)
                ' Blank or whitespace-only values are stored as an empty string. Either way the
                ' new text then becomes the change baseline, so a value set in code does not count
                ' for HasValueChanged. It still fires EditBox_TextChanged and so sets _hasChanged.
                If Not String.IsNullOrWhiteSpace(value) Then
                    Me.TelerikEditBox.Text = value.ToString()
                Else
                    Me.TelerikEditBox.Text = ""
                End If

                Me.ResetPrevText()
            End Set
        End Property

        Public Property PlaceholderText As Object
            Get
                Return Me.TelerikEditBox.NullText
            End Get
            Set(value As Object)
                If value IsNot Nothing Then
                    Me.TelerikEditBox.NullText = value.ToString
                Else
                    Me.TelerikEditBox.NullText = ""
                End If

            End Set
        End Property

        ''' <summary>
        ''' True while the editor text differs from the baseline saved by ResetPrevText or the Value
        ''' setter. It compares the raw text, not the cleaned Value.
        ''' </summary>
        Public ReadOnly Property HasValueChanged As Boolean
            Get
                If TelerikEditBox.Text <> _prevText Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property IsMultiLine As Boolean
            Get
                Return Me.TelerikEditBox.Multiline
            End Get
            Set(value As Boolean)
                ' Multi-line mode also makes the control stretchy and raises the bottom padding to
                ' 6, against 3 for single-line. AcceptsReturn is set True whichever mode is
                ' chosen.
                Me.TelerikEditBox.Multiline = value
                Me.TelerikEditBox.AcceptsReturn = True
                Me._isStretchy = value
                If value = True Then
                    Me.Padding = New Padding(Padding.Left, Padding.Top, Padding.Right, 6)
                Else
                    Me.Padding = New Padding(Padding.Left, Padding.Top, Padding.Right, 3)
                End If
            End Set
        End Property

        Public Property TextAlignment As Object
            Get
                Return Me.TelerikEditBox.TextAlign
            End Get
            Set(value As Object)
                ' The value goes through CInt, so it must be a number or an enum value that
                ' converts to one.
                Me.TelerikEditBox.TextAlign = CInt(value)
            End Set
        End Property

        Public ReadOnly Property HasTextChanged As Boolean
            Get
                If TelerikEditBox.Text <> _prevText Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
#End Region

#Region "Public Methods"

        Public Sub New()
            Me.InitializeComponent()
            ' Replaces the designer font with the StyleHelper font at 8.25 points.
            Me.TelerikEditBox.Font = StyleHelper.GetFont(8.25F, False, False)
        End Sub

        Public Sub ResetPrevText()
            _prevText = Me.TelerikEditBox.Text
        End Sub

#End Region

#Region "Protected Methods"

        Private Sub TelerikEditBox_Click(sender As Object, e As MouseEventArgs) Handles TelerikEditBox.Click
            ' The log text uses Name, which is the inner editor box's name.
            Settings.WFSV.LogUserActivity.Invoke($"{Me.Name} Clicked")
        End Sub

        Private Sub EditBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TelerikEditBox.TextChanged
            If Not Settings.WFSV.IsSuppressEvents Then
                RaiseEvent TextChanged(Me, e)
            End If
            _hasChanged = True
        End Sub

        Private Sub EditBox_GotFocus(sender As Object, e As EventArgs) Handles TelerikEditBox.GotFocus
            _hasChanged = False
        End Sub

        Protected Sub EditBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TelerikEditBox.Enter
            ' On entry a single-line box selects all its text, while a multi-line box puts the
            ' caret at the end.
            Me.ResetSelection()
        End Sub

        Protected Sub EditBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TelerikEditBox.Leave
            ' Leaving raises Validated before the selection is reset.
            RaiseEvent Validated(sender, Nothing)
            Me.ResetSelection()
        End Sub

        Friend Sub Resized()
            ' Shrinks the editor box by one pixel on each call. It is reached through
            ' IManualResize.Resized.
            Me.TelerikEditBox.Height -= 1
        End Sub

        Private Sub IManualResize_Resized() Implements IManualResize.Resized
            Me.Resized()
        End Sub

        ''' <summary>
        ''' Only for multi-line, and only when the control plus its padding does not fit in the
        ''' parent. Example: parent height 200, parent vertical padding 10, own vertical padding 9
        ''' gives a height of 181. If the result is not positive, nothing changes. The height is the
        ''' control's own: its docked editor box takes it (set on the box, the dock set it back and
        ''' the two resized each other without end under Mono).
        ''' </summary>
        Friend Sub EditBox_Resized(ByVal sender As Object, ByVal e As System.EventArgs) Handles TelerikEditBox.Resize
            If Me.IsMultiLine Then
                If Me.Parent IsNot Nothing Then
                    If Not Me.Height + Me.Padding.Vertical < (Me.Parent.Height - Me.Parent.Padding.Vertical) Then
                        If (Me.Parent.Height - (Me.Parent.Padding.Vertical + Me.Padding.Vertical)) > 0 Then
                            DirectCast(Me, Control).Height = (Me.Parent.Height - (Me.Parent.Padding.Vertical + Me.Padding.Vertical))
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Non-string input and multi-line text come back unchanged. Example: the single-line text
        ''' "  ab", tab, "c€ " loses the tab and the euro sign and is trimmed to "abc".
        ''' </summary>
        Protected Function CleanContents(ByVal text As Object) As Object
            Dim cleanText As Object = Nothing
            ' Matches runs of characters outside U+0020 to U+00FF, including tabs, line breaks and
            ' other control characters.
            Dim pattern As String = "[^\u0020-\u00FF]+"

            If text.GetType Is GetType(String) Then
                If String.IsNullOrWhiteSpace(text) Then
                    cleanText = Nothing
                ElseIf Me.IsMultiLine = False Then
                    cleanText = Trim(System.Text.RegularExpressions.Regex.Replace(text, pattern, ""))
                Else
                    cleanText = text
                End If
            Else
                cleanText = text
            End If
            Return cleanText
        End Function

        Protected Overrides Sub EditBox_GenericKeyDown(sender As Object, e As KeyEventArgs) Handles TelerikEditBox.KeyDown
            ' The base handler runs first. If it marks the key handled, Enter is ignored here.
            MyBase.EditBox_GenericKeyDown(sender, e)
            If Not e.Handled Then
                If e.KeyCode = Keys.Enter Then
                    If Not Settings.WFSV.IsSuppressEvents Then
                        If Me.IsFilter OrElse _hasChanged Then
                            _hasChanged = False
                            If Not Me.IsMultiLine Then
                                ' After an accepted Enter, single-line text is fully selected, so
                                ' the next typing replaces it.
                                Me.TelerikEditBox.SelectAll()
                            End If
                            RaiseEvent EnterKeyPressed(Me, e)
                        End If
                    End If
                End If
            End If

        End Sub

        Protected Sub EditBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TelerikEditBox.PreviewKeyDown
            If e.KeyCode = Keys.Enter Then
                ' Marking Enter as an input key sends it to the KeyDown handler instead of letting
                ' the form's dialog-key processing take it.
                e.IsInputKey = True
            End If
            ' Tab and Enter raise Validated before the key is processed. Enter does this even in
            ' multi-line mode, where focus stays in the box.
            If e.KeyCode = Keys.Tab OrElse e.KeyCode = Keys.Enter Then
                RaiseEvent Validated(sender, Nothing)
            End If
        End Sub

        Public Sub ResetSelection()
            If Me.IsMultiLine Then
                ' Puts the caret after the last character with nothing selected.
                Me.TelerikEditBox.SelectionStart = Me.TelerikEditBox.Text.Length
                Me.TelerikEditBox.SelectionLength = 0
            Else
                Me.TelerikEditBox.SelectAll()
            End If
        End Sub

        Public Overrides Sub ApplyFullAccess()
            MyBase.ApplyFullAccess()
            Me.TelerikEditBox.ReadOnly = False
        End Sub

        Public Overrides Sub ApplyReadOnly()
            MyBase.ApplyReadOnly()
            Me.TelerikEditBox.ReadOnly = True
        End Sub
#End Region

    End Class

End Namespace
