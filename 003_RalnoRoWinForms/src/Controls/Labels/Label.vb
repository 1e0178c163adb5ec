Imports Telerik.WinControls.UI

Namespace Controls.Labels

    ''' <summary>A caption on a screen; a filter label stays visible when access is denied.</summary>
    Public Class Label
        Inherits Base.BaseControl

        ''' <summary>
        ''' The inner RadLabel fills the control, and every text, font and color property below
        ''' reads and writes it, so the outer control draws no text of its own.
        ''' </summary>
        Private ReadOnly _telerikLabel As New RadLabel With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(_telerikLabel)
            Dock = DockStyle.Fill
            ' A caption is never a tab stop, so tabbing passes over it.
            TabStop = False
            DefaultTabStop = False
            ' Both permission back colors are transparent, so the caption keeps a see-through
            ' background whether it is shown read-only or with full access.
            ReadOnlyBackColor = Color.Transparent
            FullAccessBackColor = Color.Transparent
            ' The font is set on the inner label, where the Font override below reads it back.
            _telerikLabel.Font = Helpers.StyleHelper.GetFont(8.25F, False, False)
        End Sub

        Friend Overrides ReadOnly Property TelerikControl As RadControl
            Get
                ' The base control reaches the Telerik label through this property.
                Return _telerikLabel
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _telerikLabel.Text
            End Get
            Set(value As String)
                _telerikLabel.Text = value
            End Set
        End Property

        ''' <summary>A filter label is a filter control: never hidden, only made read-only.</summary>
        Public Property IsFilterLabel As Boolean
            Get
                ' IsFilterLabel is only another name for the base IsFilter flag; the two can never
                ' differ.
                Return IsFilter
            End Get
            Set(value As Boolean)
                IsFilter = value
            End Set
        End Property

        Public Property TextAlignment As ContentAlignment
            Get
                Return _telerikLabel.TextAlignment
            End Get
            Set(value As ContentAlignment)
                _telerikLabel.TextAlignment = value
                ' Invalidate repaints the label so that the new alignment shows at once.
                _telerikLabel.Invalidate()
            End Set
        End Property

        Public Property TextOrientation As Orientation
            Get
                Return _telerikLabel.TextOrientation
            End Get
            Set(value As Orientation)
                _telerikLabel.TextOrientation = value
                ' The label is repainted here for the same reason, so a turned caption is drawn at
                ' once.
                _telerikLabel.Invalidate()
            End Set
        End Property

        Public Overrides Property Font As Font
            Get
                Return _telerikLabel.Font
            End Get
            Set(value As Font)
                ' Only the inner label's font changes; MyBase.Font is left as it was.
                _telerikLabel.Font = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return _telerikLabel.ForeColor
            End Get
            Set(value As Color)
                _telerikLabel.ForeColor = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return _telerikLabel.BackColor
            End Get
            Set(value As Color)
                ' The color goes to the inner label, which fills the whole control.
                _telerikLabel.BackColor = value
            End Set
        End Property

    End Class

End Namespace
