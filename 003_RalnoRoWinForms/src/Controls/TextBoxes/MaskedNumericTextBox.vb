' Numeric version of the masked box that converts the editor value to T and, when T is Decimal,
' keeps trailing zeros off the display. A FormatString that starts with "g" is stored as given. It
' is applied in its "n" form when the value is set or the box gains focus, and StripTrailingZeros
' narrows it to the digits actually present. Text rewrites run with Settings.WFSV.IsSuppressEvents
' raised, so the base class raises no TextChanged for them.
Imports System.Windows.Forms.Keys

Namespace Controls.TextBoxes
Public Class MaskedNumericTextBox(Of T)
    Inherits MaskedTextBox(Of T)

    Public Property MinValue As Decimal?
    Public Property MaxValue As Decimal?

    Friend Overrides ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
        Get
            Return TelerikMaskedEditBox
        End Get
    End Property

#Region " Properties "

    ''' <summary>
    ''' The getter returns Nothing for a null or empty value, for empty text, or when the conversion
    ''' to T throws. The setter first widens the mask back to the "n" form, undoing an earlier
    ''' narrowing such as N1. It then maps DBNull to Nothing and enums to Integer, strips zeros and
    ''' resets the HasTextChanged baseline.
    ''' </summary>
    Public Overloads Overrides Property Value As Object
        Get
            Try
                If (TelerikMaskedEditBox.Value IsNot Nothing) AndAlso (TelerikMaskedEditBox.Value <> "") AndAlso (Not String.IsNullOrEmpty(TelerikMaskedEditBox.Text)) Then
                    Return CType(TelerikMaskedEditBox.Value, T)
                Else
                    Return Nothing
                End If
            Catch
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Object)
            TelerikMaskedEditBox.Mask = FormatString.Replace("g", "n")
            If value Is DBNull.Value Then value = Nothing
            If value?.GetType().IsEnum = True Then value = CInt(value)
            TelerikMaskedEditBox.Value = value
            StripTrailingZeros()
            ResetPrevText()
        End Set
    End Property

    Public Property PlaceholderText As Object
        Get
            Return TelerikMaskedEditBox.NullText
        End Get
        Set(value As Object)
            If value IsNot Nothing Then
                TelerikMaskedEditBox.NullText = value.ToString()
            Else
                TelerikMaskedEditBox.NullText = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empty text counts as valid; otherwise the value is valid only if it converts to T without
    ''' throwing.
    ''' </summary>
    Public ReadOnly Property IsValueValid As Boolean
        Get
            If String.IsNullOrEmpty(TelerikMaskedEditBox.Text) Then
                Return True
            End If

            Try
                Dim value As T = CType(TelerikMaskedEditBox.Value, T)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Keeps the string as given, e.g. "g4", because the editor Mask is later swapped for "n4" or
    ''' N0 to N6. StripTrailingZeros tests this stored string for its leading "g".
    ''' </summary>
    Private _formatString As String
    Public Overrides Property FormatString As String
        Get
            Return _formatString
        End Get
        Set
            TelerikMaskedEditBox.Mask = value
            TelerikMaskedEditBox.MaskType = Telerik.WinControls.UI.MaskType.Numeric

            _formatString = value
        End Set
    End Property

    ' Property to get or set the HorizontalAlignment
    Public Property TextAlignment As Object
        Get
            Return TelerikMaskedEditBox.TextAlign
        End Get
        Set(ByVal value As Object)
            TelerikMaskedEditBox.TextAlign = CInt(value)
        End Set
    End Property

#End Region

#Region " Constructors "


    Public Sub New()


    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' The base handling (Delete/Backspace clearing, MaxLength blocking, Enter) always runs first.
    ''' For Decimal only, the period key then moves the caret instead of being typed.
    ''' </summary>
    Protected Overrides Sub EditBox_GenericKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        MyBase.EditBox_GenericKeyDown(sender, e)

        If GetType(T) IsNot GetType(Decimal) Then Return

        If Not TelerikMaskedEditBox.ReadOnly Then

            If TelerikMaskedEditBox.MaskType = Telerik.WinControls.UI.MaskType.Numeric Then

                If (e.KeyCode = Keys.OemPeriod) Or (e.KeyCode = Keys.Decimal) Then

                    If TelerikMaskedEditBox.SelectionLength = TelerikMaskedEditBox.Text.Length() Then
                        ' they selected all the text and hit period, so lets go ahead and start a value of 0.0
                        TelerikMaskedEditBox.Value = "0.0"

                        Dim pos = TelerikMaskedEditBox.Text.ToString.LastIndexOf("."c)
                        ' Index 2 is the first digit after the point in "0.0", so the next typed
                        ' digit overwrites it.
                        TelerikMaskedEditBox.SelectionStart = 2
                        TelerikMaskedEditBox.SelectionLength = 1
                        e.SuppressKeyPress = True
                    Else

                        ' E.g. for "12.50", pos is 2 and the "5" is selected. Without a period,
                        ' LastIndexOf gives -1 and the selection starts at 0. Either way the
                        ' period itself is never inserted.
                        Dim pos = TelerikMaskedEditBox.Text.ToString.LastIndexOf("."c)
                        TelerikMaskedEditBox.SelectionStart = pos + 1
                        TelerikMaskedEditBox.SelectionLength = 1
                        e.SuppressKeyPress = True
                    End If


                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Only for Decimal under full access, this re-applies the wider "n" mask while keeping the
    ''' shown text, and maps empty text to a Nothing value. The previous suppression flag is
    ''' restored rather than cleared, so an outer suppression stays in force.
    ''' </summary>
    Private Sub TelerikMaskedEditBox_GotFocus(sender As Object, e As EventArgs) Handles TelerikMaskedEditBox.GotFocus
        If GetType(T) IsNot GetType(Decimal) Then
            Return
        End If

        If ControlPermissionHelper.CurrentPermissionType = Security.PermissionType.FullAccess Then
            Dim existing = TelerikMaskedEditBox.Text

            Dim cur = Settings.WFSV.IsSuppressEvents
            Settings.WFSV.IsSuppressEvents = True
            TelerikMaskedEditBox.Mask = FormatString.Replace("g", "n")
            If existing = "" Then
                TelerikMaskedEditBox.Value = Nothing
            Else
                TelerikMaskedEditBox.Text = existing
            End If
            TelerikMaskedEditBox.SelectionStart = 0
            TelerikMaskedEditBox.SelectionLength = TelerikMaskedEditBox.Text.Length
            Settings.WFSV.IsSuppressEvents = cur
        End If
    End Sub

    ''' <summary>
    ''' This pairs with GotFocus: focus widens the mask and leaving narrows it again.
    ''' </summary>
    Private Sub TelerikMaskedEditBox_LostFocus(sender As Object, e As EventArgs) Handles TelerikMaskedEditBox.LostFocus
        StripTrailingZeros()

    End Sub

    ''' <summary>
    ''' Marking Enter as an input key lets it reach KeyDown, where the base class raises
    ''' EnterKeyPressed, instead of the form treating it as a dialog key.
    ''' </summary>
    Protected Sub TelerikMaskedEditBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TelerikMaskedEditBox.PreviewKeyDown
        If e.KeyCode = Keys.Enter Then
            e.IsInputKey = True

        End If
    End Sub

    ''' <summary>
    ''' Works only for Decimal, and only when the stored FormatString starts with lowercase "g" and
    ''' the text parses.
    ''' </summary>
    Private Sub StripTrailingZeros()
        If GetType(T) IsNot GetType(Decimal) Then
            Return
        End If

        Dim value = Decimal.MinValue
        If (FormatString.StartsWith("g") AndAlso Decimal.TryParse(TelerikMaskedEditBox.Text, value)) Then
            Dim cur = Settings.WFSV.IsSuppressEvents
            Settings.WFSV.IsSuppressEvents = True
            Dim newText = value.ToString("G29")
            ' G29 drops trailing zeros, and the mask gets exactly that many fractional digits.
            ' E.g. "12.500" becomes "12.5", giving N1, and "3.000" becomes "3", giving N0. More
            ' than six digits fall back to plain "N".
            Select Case If(newText.IndexOf(".") > -1, newText.Substring(newText.IndexOf(".") + 1).Length, 0)
                Case 0
                    TelerikMaskedEditBox.Mask = "N0"
                Case 1
                    TelerikMaskedEditBox.Mask = "N1"
                Case 2
                    TelerikMaskedEditBox.Mask = "N2"
                Case 3
                    TelerikMaskedEditBox.Mask = "N3"
                Case 4
                    TelerikMaskedEditBox.Mask = "N4"
                Case 5
                    TelerikMaskedEditBox.Mask = "N5"
                Case 6
                    TelerikMaskedEditBox.Mask = "N6"
                Case Else
                    TelerikMaskedEditBox.Mask = "N"
            End Select
            TelerikMaskedEditBox.Text = newText
            Settings.WFSV.IsSuppressEvents = cur
        End If
    End Sub

#End Region


End Class
End Namespace
