' Date-mask text box built on a Telerik masked edit box and generic in its value type T. Value
' keeps the typed value in typedValue and writes its text form into the editor. FormatString sets
' the mask and switches the mask type to DateTime each time it is set.
Imports Telerik.WinControls.UI
Imports System.Drawing
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Controls.TextBoxes
    Partial Public Class MaskedDateTimeTextBox(Of T)
        Inherits MaskedTextBox(Of T)

#Region "Properties"

        Friend Property typedValue As T

        Friend Overrides ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
            Get
                Return TelerikMaskedEditBox
            End Get
        End Property

        Public Overrides Property FormatString As String
            Get
                Return TelerikMaskedEditBox.Mask
            End Get
            Set(value As String)
                TelerikMaskedEditBox.Mask = value
                TelerikMaskedEditBox.MaskType = MaskType.DateTime
            End Set
        End Property

        Public Overrides Property Value As Object
            Get
                Return typedValue
            End Get
            Set(ByVal value As Object)
                ' Nothing clears the editor's text and value as well as the stored value.
                ' Otherwise only the editor text is set, from value.ToString, and value is
                ' converted to T when stored.
                If value Is Nothing Then
                    TelerikMaskedEditBox.Text = Nothing
                    TelerikMaskedEditBox.Value = Nothing
                    typedValue = Nothing
                Else
                    TelerikMaskedEditBox.Text = value.ToString
                    typedValue = value
                End If
            End Set
        End Property

#End Region

#Region "Public Methods"
        Sub New()
        End Sub


        Public Overrides Sub ApplyFullAccess()
            ' For a date type, the call only shows an error box and changes no access; other types
            ' get no change either.
            If GetType(T) = GetType(Date) Or GetType(T) = GetType(DateTime) Then
                MsgBox("ERROR : Cannot set a TextBox to FullAccess for a Date or DateTime")
            End If
        End Sub

#End Region

    End Class

End Namespace
