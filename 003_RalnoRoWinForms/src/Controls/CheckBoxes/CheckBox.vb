Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI

Namespace Controls.CheckBoxes

    ''' <summary>A check box whose value is IsChecked (Nothing when indeterminate).</summary>
    Public Class CheckBox
        Inherits Base.BaseControl

        ''' <summary>
        ''' The wrapped Telerik box fills this control; caption, colours and read-only state are
        ''' passed straight through to it.
        ''' </summary>
        Private ReadOnly _telerikCheckBox As New RadCheckBox With {.Dock = DockStyle.Fill}

        Public Event ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New()
            Controls.Add(_telerikCheckBox)
            Dock = DockStyle.Fill
            AddHandler _telerikCheckBox.ToggleStateChanged, AddressOf TelerikCheckBox_ToggleStateChanged
        End Sub

        Friend Overrides ReadOnly Property TelerikControl As RadControl
            Get
                Return _telerikCheckBox
            End Get
        End Property

        ''' <summary>
        ''' On gives True, Off gives False, and any other state (indeterminate) gives Nothing.
        ''' </summary>
        Public Property IsChecked As Boolean?
            Get
                Select Case _telerikCheckBox.ToggleState
                    Case ToggleState.On
                        Return True
                    Case ToggleState.Off
                        Return False
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(value As Boolean?)
                ' Nothing turns three-state mode on so the box can hold the indeterminate state;
                ' True or False turns it off, so afterwards the user can only toggle on and off.
                _telerikCheckBox.IsThreeState = Not value.HasValue
                ' Nothing maps to Indeterminate, True to On, False to Off.
                _telerikCheckBox.ToggleState = If(Not value.HasValue, ToggleState.Indeterminate, If(value.Value, ToggleState.On, ToggleState.Off))
            End Set
        End Property

        Public Property Caption As String
            Get
                Return _telerikCheckBox.Text
            End Get
            Set(value As String)
                _telerikCheckBox.Text = value
            End Set
        End Property

        Private Sub TelerikCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            ' Changes made while the program-wide suppress flag is on, including those from
            ' setting IsChecked, are neither logged nor passed on.
            If Settings.WFSV.IsSuppressEvents Then Exit Sub
            ' The change is logged under the control's Name, then raised with this wrapper, not
            ' the inner Telerik box, as sender.
            Settings.WFSV.LogUserActivity($"{Name} Toggled")
            RaiseEvent ToggleStateChanged(Me, e)
        End Sub

        Public Overrides Property ForeColor As Color
            Get
                Return _telerikCheckBox.ForeColor
            End Get
            Set(value As Color)
                _telerikCheckBox.ForeColor = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return _telerikCheckBox.BackColor
            End Get
            Set(value As Color)
                _telerikCheckBox.BackColor = value
            End Set
        End Property

        ''' <summary>
        ''' The base runs first, then the inner box is made editable.
        ''' </summary>
        Public Overrides Sub ApplyFullAccess()
            MyBase.ApplyFullAccess()
            _telerikCheckBox.ReadOnly = False
        End Sub

        Public Overrides Sub ApplyReadOnly()
            MyBase.ApplyReadOnly()
            _telerikCheckBox.ReadOnly = True
        End Sub

    End Class

End Namespace
