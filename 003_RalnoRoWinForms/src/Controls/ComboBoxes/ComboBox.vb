Imports Telerik.WinControls.UI

Namespace Controls.ComboBoxes

    ''' <summary>
    ''' A drop-down of the rows of a DataTable: Initialize gives the data, the value column and the
    ''' text column; SelectedValue is the value column of the chosen row, Nothing when none.
    ''' </summary>
    Public Class ComboBox
        Inherits Base.BaseControl

        ''' <summary>
        ''' The inner Telerik list holds the data, selection and text; this wrapper only converts
        ''' values and filters its events.
        ''' </summary>
        Private ReadOnly _telerikDropDown As New RadDropDownList With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' Kept so SelectFirstItem can check for rows; Nothing until Initialize runs.
        ''' </summary>
        Private _data As DataTable
        Private _valueMember As String
        ''' <summary>
        ''' True only while Initialize rebinds, so the selection changes that rebinding causes raise
        ''' no SelectedValueChanged.
        ''' </summary>
        Private _isBinding As Boolean

        Public Event SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Public Event EnterKeyPressed(ByVal sender As Object, ByVal e As KeyEventArgs)

        Public Sub New()
            Controls.Add(_telerikDropDown)
            Dock = DockStyle.Fill
            _telerikDropDown.Font = Helpers.StyleHelper.GetFont(8.25F, False, False)
            AddHandler _telerikDropDown.SelectedValueChanged, AddressOf TelerikDropDown_SelectedValueChanged
            AddHandler _telerikDropDown.KeyDown, AddressOf TelerikDropDown_KeyDown
        End Sub

        Friend Overrides ReadOnly Property TelerikControl As RadControl
            Get
                Return _telerikDropDown
            End Get
        End Property

        Public Sub Initialize(ByVal data As DataTable, ByVal valueMember As String, ByVal displayMember As String)
            ' The choice is read before the data source is replaced, since rebinding loses it.
            Dim current = SelectedValue
            _isBinding = True
            Try
                _data = data
                _valueMember = valueMember
                ' The old source is detached before the members change, so the new value and
                ' display columns apply to the new data.
                _telerikDropDown.DataSource = Nothing
                _telerikDropDown.ValueMember = valueMember
                _telerikDropDown.DisplayMember = displayMember
                _telerikDropDown.DataSource = data
                ' No row is chosen by default; e.g. an earlier choice of 5 is set again below,
                ' otherwise the list stays empty.
                _telerikDropDown.SelectedIndex = -1
                ' The earlier choice is kept when the new data still holds it.
                If current.HasValue Then _telerikDropDown.SelectedValue = current.Value
            Finally
                ' Reset in Finally so a failed bind does not leave every later selection change
                ' silenced.
                _isBinding = False
            End Try
        End Sub

        Public Property SelectedValue As Integer?
            Get
                Dim value = _telerikDropDown.SelectedValue
                ' Nothing when there is no value, a DBNull value or no selected row; otherwise the
                ' value column must hold numbers CInt can convert, or the read throws.
                If value Is Nothing OrElse value Is DBNull.Value OrElse _telerikDropDown.SelectedIndex < 0 Then Return Nothing
                Return CInt(value)
            End Get
            Set(value As Integer?)
                ' Nothing is passed on as a null SelectedValue.
                If value.HasValue Then _telerikDropDown.SelectedValue = value.Value Else _telerikDropDown.SelectedValue = Nothing
            End Set
        End Property

        Public ReadOnly Property SelectedText As String
            Get
                ' The list's Text counts only while a row is selected.
                Return If(_telerikDropDown.SelectedIndex < 0, Nothing, _telerikDropDown.Text)
            End Get
        End Property

        ''' <summary>The data row of the chosen item, or Nothing.</summary>
        Public ReadOnly Property SelectedDataRow As DataRow
            Get
                ' Nothing when no item is selected or the item is not a DataRowView.
                Dim view = TryCast(_telerikDropDown.SelectedItem, DataRowView)
                Return view?.Row
            End Get
        End Property

        Public Sub Clear()
            ' Only the selection is cleared; the bound data stays.
            _telerikDropDown.SelectedIndex = -1
        End Sub

        Public Sub SelectFirstItem()
            ' Does nothing before Initialize or when the table has no rows.
            If _data IsNot Nothing AndAlso _data.Rows.Count > 0 Then _telerikDropDown.SelectedIndex = 0
        End Sub

        Private Sub TelerikDropDown_SelectedValueChanged(sender As Object, e As EventArgs)
            ' Skipped while Initialize rebinds or while the program-wide suppress flag is on.
            If _isBinding OrElse Settings.WFSV.IsSuppressEvents Then Exit Sub
            Settings.WFSV.LogUserActivity($"{Name} Selected {SelectedValue}")
            RaiseEvent SelectedValueChanged(Me, e)
        End Sub

        Private Sub TelerikDropDown_KeyDown(sender As Object, e As KeyEventArgs)
            ' Only an Enter not yet handled is taken; it is marked handled before the event is
            ' raised, so subscribers receive e with Handled already True.
            If e.KeyCode = Keys.Enter AndAlso Not e.Handled Then
                e.Handled = True
                RaiseEvent EnterKeyPressed(Me, e)
            End If
        End Sub

        Public Overrides Property ForeColor As Color
            Get
                Return _telerikDropDown.ForeColor
            End Get
            Set(value As Color)
                _telerikDropDown.ForeColor = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return _telerikDropDown.BackColor
            End Get
            Set(value As Color)
                _telerikDropDown.BackColor = value
            End Set
        End Property

        ''' <summary>
        ''' The base runs first, then the inner list is made editable.
        ''' </summary>
        Public Overrides Sub ApplyFullAccess()
            MyBase.ApplyFullAccess()
            _telerikDropDown.ReadOnly = False
        End Sub

        ''' <summary>
        ''' The base runs first, then the inner list is made read-only.
        ''' </summary>
        Public Overrides Sub ApplyReadOnly()
            MyBase.ApplyReadOnly()
            _telerikDropDown.ReadOnly = True
        End Sub

    End Class

End Namespace
