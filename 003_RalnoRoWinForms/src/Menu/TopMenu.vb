' Builds a Telerik menu bar from a list of menu sections and turns item clicks into a
' MenuItemSelected event that carries the clicked item's name. Create makes one top-level item per
' section that has items. Each non-empty sub-section becomes a nested group holding its options,
' and the section's own options follow the groups. Clicks on leaf items go through
' MenuItemClicked, and losing focus closes every open drop-down. The Telerik menu comes from
' InitializeComponent in the constructor, so every other member depends on it.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Events
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base

Namespace Menu

Public Partial Class TopMenu
    Inherits BaseControl

    ''' <summary>
    ''' Gives the base control the wrapped Telerik menu to work with.
    ''' </summary>
    Friend Overrides ReadOnly Property TelerikControl() As Telerik.WinControls.RadControl
        Get
            Return _telerikMenu
        End Get
    End Property

    ''' <summary>
    ''' Colours are passed through to the inner menu, so the visible bar shows what callers set
    ''' here.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return _telerikMenu.BackColor
        End Get
        Set(ByVal value As Color)
            _telerikMenu.BackColor = value
        End Set
    End Property
    Public Overrides Property ForeColor() As Color
        Get
            Return _telerikMenu.ForeColor
        End Get
        Set(ByVal value As Color)
            _telerikMenu.ForeColor = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The event args carry only the Name of the clicked item, which is the section, sub-section or
    ''' option name given to Create.
    ''' </summary>
    Public Event MenuItemSelected(ByVal Sender As Object, ByVal e As MenuItemSelectedEventArgs)

    ''' <summary>
    ''' Only appends items and never clears existing ones, so calling it twice adds the sections
    ''' twice.
    ''' </summary>
    Public Sub Create(ByVal menuSections As List(Of MenuSection))

        For Each section As MenuSection In menuSections
            If Not section.HasMenuItem Then
                Continue For
            End If

            ' An empty Caption falls back to TopCaption, and the section object itself is changed.
            If section.Caption = "" Then
                section.Caption = section.TopCaption
            End If

            Dim sectionMenuItem As New RadMenuItem

            ' A shortcut is added when either the modifier or the key is non-zero.
            If CInt(section.ShortCutKeyModifier) <> 0 Or CInt(section.ShortCutKeyMapping) <> 0 Then
                Dim SectionShortcutKey As New RadShortcut(section.ShortCutKeyModifier, section.ShortCutKeyMapping)
                sectionMenuItem.Shortcuts.Add(SectionShortcutKey)

                'Add the underline tag for the shortcut key
                If section.Caption.ToUpper.Contains(section.ShortCutKeyMapping.ToString) Then
                    ' The closing tag is inserted first, just after the first matching letter, so
                    ' the opening tag can then be placed in front of that same letter. For a
                    ' "File" caption with key F, "FILE" has F at index 0, giving "F</u>ile" and
                    ' then "<u>F</u>ile". The key's enum name is what is searched for.
                    section.Caption = section.Caption.Insert(section.Caption.ToUpper.IndexOf(section.ShortCutKeyMapping.ToString) + 1, "</u>")
                    section.Caption = section.Caption.Insert(section.Caption.ToUpper.IndexOf(section.ShortCutKeyMapping.ToString), "<u>")
                    section.Caption = "<html>" & section.Caption & "</html>"

                    ' The text primitive in the item's layout is made transparent, and only
                    ' sections whose caption was underlined get a click handler.
                    Dim tp As Telerik.WinControls.Primitives.TextPrimitive = sectionMenuItem.Layout.FindDescendant(Of Telerik.WinControls.Primitives.TextPrimitive)
                    tp.ForeColor = Color.Transparent
                    AddHandler sectionMenuItem.Click, AddressOf MenuItemClicked
                End If
            End If

            sectionMenuItem.Name = section.Name
            sectionMenuItem.Text = section.Caption
            sectionMenuItem.HintText = ""

            _telerikMenu.Items.Add(sectionMenuItem)

            'These are also first level menu items - Create telerik MenuItems in the current telerik MenuItem collection
            For Each subSection As MenuSubSection In section.MenuSubSections
                ' Sub-sections without options are skipped so that no empty group item appears.
                If subSection.MenuOptions.Count = 0 Then
                    Continue For
                End If

                Dim optionGroupMenuItem As New RadMenuItem

                If CInt(subSection.ShortCutKeyModifier) <> 0 Or CInt(subSection.ShortCutKeyMapping) <> 0 Then
                    Dim optionShortcutKey As New RadShortcut(subSection.ShortCutKeyModifier, subSection.ShortCutKeyMapping)
                    optionGroupMenuItem.Shortcuts.Add(optionShortcutKey)
                End If

                optionGroupMenuItem.Name = subSection.Name
                ' Group items get no click handler, so they only open their own children.
                optionGroupMenuItem.Text = subSection.TopCaption
                sectionMenuItem.Items.Add(optionGroupMenuItem)
                For Each menuOption As MenuOption In subSection.MenuOptions
                    Dim optionMenuItem As New RadMenuItem

                    If CInt(menuOption.ShortCutKeyModifier) <> 0 Or CInt(menuOption.ShortCutKeyMapping) <> 0 Then
                        'Create a RadShortcut object and add to Shortcuts collection of the UI clsMenuItem
                        Dim optionShortcutKey As New RadShortcut(menuOption.ShortCutKeyModifier, menuOption.ShortCutKeyMapping)
                        optionMenuItem.Shortcuts.Add(optionShortcutKey)
                    End If

                    optionMenuItem.Name = menuOption.Name
                    optionMenuItem.Text = menuOption.TopCaption
                    AddHandler optionMenuItem.Click, AddressOf MenuItemClicked
                    optionGroupMenuItem.Items.Add(optionMenuItem)
                Next
            Next
            'These are also first level menu items - Create telerik MenuItems in the current telerik MenuItem collection
            For Each menuOption As MenuOption In section.MenuOptions
                Dim optionMenuItem As New RadMenuItem

                If CInt(menuOption.ShortCutKeyModifier) <> 0 Or CInt(menuOption.ShortCutKeyMapping) <> 0 Then
                    'Create a RadShortcut object and add to Shortcuts collection of the UI clsMenuItem
                    Dim optionShortcutKey As New RadShortcut(menuOption.ShortCutKeyModifier, menuOption.ShortCutKeyMapping)
                    optionMenuItem.Shortcuts.Add(optionShortcutKey)
                End If

                optionMenuItem.Name = menuOption.Name

                optionMenuItem.Text = menuOption.TopCaption
                AddHandler optionMenuItem.Click, AddressOf MenuItemClicked
                sectionMenuItem.Items.Add(optionMenuItem)
            Next

        Next

        Refresh()
    End Sub
    ''' <summary>
    ''' Looks up top-level items only, by Name, and does nothing when no item has that name.
    ''' </summary>
    Public Sub SetMenuSectionText(ByVal menuSectionName As String, ByVal newMenuSectionName As String)
        Try

            If _telerikMenu.Items(menuSectionName) IsNot Nothing Then
                Dim sectionMenuItem = CType(_telerikMenu.Items(menuSectionName), RadMenuItem)
                sectionMenuItem.Text = newMenuSectionName
            End If

        Catch ex As Exception
            Dim message As String = String.Format("{0} setting the Menu Section Text '{1}'", "An error occurred while", menuSectionName)
            App.MainForm.LogHandledWindowsException("TopMenu.SetMenuSectionText", message, Nothing, ex)
            MessageBoxHelper.ShowOK(message, False)
        End Try
    End Sub

    Private Sub MenuItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' The click is ignored while another top-level item that has children has its drop-down
        ' open.
        For Each sectionMenuItem As RadMenuItem In _telerikMenu.Items
            If sectionMenuItem.HasChildren AndAlso sectionMenuItem.Name <> TryCast(sender, RadMenuItem).Name Then
                If sectionMenuItem.IsPopupShown Then
                    Return
                End If
            End If
        Next

        ' An item with children opens its drop-down; a leaf item raises MenuItemSelected instead.
        ' The name comes from a late-bound read of sender.Name.
        If TryCast(sender, RadMenuItem).HasChildren Then
            TryCast(sender, RadMenuItem).ShowChildItems()
        End If

        If Not TryCast(sender, RadMenuItem).HasChildren Then
            RaiseEvent MenuItemSelected(sender, New MenuItemSelectedEventArgs(sender.Name))
        End If

    End Sub

    ''' <summary>
    ''' Closes the drop-down of every top-level item when the menu loses focus.
    ''' </summary>
    Private Sub MenuLostFocus(
    ByVal sender As Object,
    ByVal e As EventArgs) Handles _telerikMenu.LostFocus

        For Each menuItem As RadMenuItem In _telerikMenu.Items
            menuItem.HideChildItems()
        Next

    End Sub

    Public Overrides Sub ApplyFullAccess()
        Enabled = True
        ' ApplyReadOnly only disables the menu, so the menu is made visible again here.
        Visible = True ' shown again after a modal screen hid it
    End Sub
    Public Overrides Sub ApplyReadOnly()
        Enabled = False
    End Sub
End Class

End Namespace
