' Builds a left-hand navigation panel from a hierarchy of menu sections, sub-sections and options,
' and defines the model classes for that hierarchy. Create turns each section into a page of a
' Telerik page view that holds a tree view, with sub-sections as root nodes and options as their
' children. Picking an option node raises MenuItemSelected with the node's name and then deselects
' the node. Create must run before SetMenuSectionText and SetMenuOptionCount, because both look
' pages up by section name. SetMenuOptionCount rewrites option captions with counts and appends
' positive ones to NotificationText until ClearNotificationText resets it.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace Menu
    Public Class LeftMenu
        Inherits BaseControl

        ''' <summary>
        ''' Raised only for option nodes, carrying the node's Name, which is the MenuOption name.
        ''' </summary>
        Public Event MenuItemSelected(ByVal Sender As Object, ByVal e As MenuItemSelectedEventArgs)

        ''' <summary>
        ''' Accumulates one "caption (count)" line per option given a positive count by
        ''' SetMenuOptionCount; nothing here clears it except ClearNotificationText.
        ''' </summary>
        Public NotificationText As String

#Region " Base Control "

        ''' <summary>
        ''' Hands the page view to BaseControl as the Telerik control this control wraps.
        ''' </summary>
        Friend Overrides ReadOnly Property TelerikControl() As Telerik.WinControls.RadControl
            Get
                Return Me.TelerikPageView
            End Get
        End Property

        ''' <summary>
        ''' Colours are forwarded to the page view, so they apply to the tabs rather than to the
        ''' user control's own surface.
        ''' </summary>
        Public Overrides Property BackColor() As Color
            Get
                Return Me.TelerikPageView.BackColor
            End Get
            Set(ByVal value As Color)
                Me.TelerikPageView.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor() As Color
            Get
                Return Me.TelerikPageView.ForeColor
            End Get
            Set(ByVal value As Color)
                Me.TelerikPageView.ForeColor = value
            End Set
        End Property

#End Region

        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        ''' <summary>
        ''' Sections, sub-sections and options flagged IsExcludeLeftMenu are skipped; only
        ''' sub-section options are rendered, never a section's direct MenuOptions. Pages are added
        ''' to whatever the page view already holds.
        ''' </summary>
        Public Sub Create(ByVal menuSections As List(Of MenuSection))

            Dim telerikPageViewPage As RadPageViewPage
            Dim telerikTreeView As RadTreeView
            Dim telerikSubSectionNode As RadTreeNode
            Dim telerikMenuOptionNode As RadTreeNode

            For Each currentSection As MenuSection In menuSections _
                                                        .Where(Function(item) Not item.IsExcludeLeftMenu) _
                                                        .Select(Function(item) item) _
                                                        .ToList
                ' HasMenuItem checks the unfiltered option lists, so a section whose options are
                ' all excluded still gets a page, with empty or headers-only content.
                If Not currentSection.HasMenuItem Then Continue For ' E.G. System Software will not appear in the left menu
                ' Text keeps the raw caption, while Title doubles "&" so a caption like "Sales &
                ' Returns" shows the ampersand instead of treating it as a mnemonic marker.
                telerikPageViewPage = New RadPageViewPage() With {.Name = currentSection.Name,
                                                                  .Text = currentSection.LeftCaption,
                                                                  .Padding = New Padding(0),
                                                                  .Margin = New Padding(0),
                                                                  .Title = currentSection.LeftCaption.Replace("&", "&&")}
                ' Expand/collapse glyphs and root lines are hidden, and every node is created
                ' expanded, so the tree always shows its full content.
                telerikTreeView = New RadTreeView() With {.EnableTheming = True,
                                                          .Margin = New Padding(0),
                                                          .Padding = New Padding(0),
                                                          .BackColor = Color.White,
                                                          .Cursor = Cursors.Default,
                                                          .Dock = DockStyle.Fill,
                                                          .ForeColor = Color.Black,
                                                          .HotTracking = True,
                                                          .Location = New Point(0, 0),
                                                          .Name = "tv" & currentSection.Name,
                                                          .ShowExpandCollapse = False,
                                                          .ShowRootLines = False,
                                                          .TreeIndent = 10,
                                                          .Focusable = False}
                ' The tree is added as the page's first control; SetMenuOptionCount finds it again
                ' through Controls(0).
                telerikPageViewPage.Controls.Add(telerikTreeView)
                Me.TelerikPageView.Controls.Add(telerikPageViewPage)

                ' All section trees share one handler; the sender tells which tree raised it.
                AddHandler telerikTreeView.SelectedNodeChanged, AddressOf SelectedNodeChanged

                For Each currentSubSection As MenuSubSection In currentSection.MenuSubSections _
                                                                        .Where(Function(item) Not item.IsExcludeLeftMenu) _
                                                                        .Select(Function(item) item) _
                                                                        .ToList
                    ' Uses the unfiltered count, so a sub-section whose options are all excluded
                    ' still shows as an empty header.
                    If currentSubSection.MenuOptions.Count = 0 Then Continue For ' E.G. System Software will not appear in the left menu

                    ' A failure is logged and shown to the user, and the loop continues with this
                    ' sub-section's options.
                    Try
                        telerikSubSectionNode = New RadTreeNode() With {.Expanded = True,
                                                                        .Name = currentSubSection.Name,
                                                                        .Text = currentSubSection.LeftCaption,
                                                                        .Font = StyleHelper.GetFont(9.75F, True, False),
                                                                        .ForeColor = Color.Black,
                                                                        .BackColor = Color.White}

                        telerikTreeView.Nodes.Add(telerikSubSectionNode)
                    Catch ex As Exception
                        Dim description = $"An error occurred while adding the Menu Sub Section '{currentSubSection.Name}' to Menu Section '{currentSection.Name}'"
                        App.MainForm.LogHandledWindowsException("LeftMenu.Create", description, $"MenuSubSection = {currentSubSection.Name}, MenuSection = {currentSection.Name}", ex)
                        MessageBoxHelper.ShowOK(description, False)
                    End Try

                    For Each currentOption As MenuOption In currentSubSection.MenuOptions _
                                                                .Where(Function(item) Not item.IsExcludeLeftMenu) _
                                                                .Select(Function(item) item) _
                                                                .ToList

                        Try
                            ' Tag keeps the bare caption so counts can be rewritten without
                            ' stacking: Tag "Orders" with count 3 gives "Orders (3)", and a later
                            ' count of 5 gives "Orders (5)", not "Orders (3) (5)".
                            telerikMenuOptionNode = New RadTreeNode() With {.Expanded = True,
                                                                            .Name = currentOption.Name,
                                                                            .Text = currentOption.LeftCaption,
                                                                            .Tag = currentOption.LeftCaption,
                                                                            .Font = StyleHelper.GetFont(9.25F, False, False)}

                            ' The option is attached under the root node found by the
                            ' sub-section's name, which must match the Name set on the header node
                            ' above.
                            telerikTreeView.Nodes(currentSubSection.Name).Nodes.Add(telerikMenuOptionNode)
                        Catch menuOptionException As Exception
                            Dim description = $"An error occurred while adding the Menu Option '{currentOption.Name}' to Menu Sub Section '{currentSubSection.Name}'"
                            App.MainForm.LogHandledWindowsException("LeftMenu.Create", description, $"MenuOption = {currentOption.Name}, MenuSubSection = {currentSubSection.Name}", menuOptionException)
                            MessageBoxHelper.ShowOK(description, False)
                        End Try
                    Next
                Next
            Next

            Me.Refresh()
        End Sub

        Public Sub ClearNotificationText()
            Me.NotificationText = Nothing
        End Sub

        ''' <summary>
        ''' Changes only the tab Text, leaving Title untouched; an unknown section name does
        ''' nothing.
        ''' </summary>
        Public Sub SetMenuSectionText(ByVal menuSectionName As String, ByVal newMenuSectionName As String)
            Try
                If Me.TelerikPageView.Pages(menuSectionName) IsNot Nothing Then
                    Dim telerikPage = Me.TelerikPageView.Pages(menuSectionName)
                    telerikPage.Text = newMenuSectionName
                End If
            Catch ex As Exception
                Dim description = $"An error occurred while setting the Menu Section Text '{menuSectionName}'"
                App.MainForm.LogHandledWindowsException("LeftMenu.SetMenuSectionText", description, Nothing, ex)
                MessageBoxHelper.ShowOK(description, False)
            End Try
        End Sub

        ''' <summary>
        ''' A Nothing count leaves the caption and NotificationText as they are. A count of 0 still
        ''' shows "(0)" but adds no notification line. Each call with a positive count appends
        ''' again, so repeated calls duplicate lines unless ClearNotificationText runs first.
        ''' </summary>
        Public Sub SetMenuOptionCount(ByVal menuSectionName As String, ByVal menuOption As String, ByVal menuOptionCount As Integer?)
            Try
                If menuOptionCount Is Nothing Then Exit Sub

                Dim telerikPage As RadPageViewPage = Me.TelerikPageView.Pages(menuSectionName)

                If telerikPage IsNot Nothing AndAlso telerikPage.Controls.Count > 0 Then
                    ' Relies on Create having placed the tree first in the page's controls; any
                    ' other control there makes the cast throw, and the catch reports it.
                    Dim telerikTree As RadTreeView = CType(telerikPage.Controls(0), RadTreeView)
                    Dim telerikNode As RadTreeNode = Me.FindMenuOption(telerikTree, menuOption)
                    If telerikNode IsNot Nothing Then
                        telerikNode.Text = $"{telerikNode.Tag} ({menuOptionCount})"
                        If menuOptionCount > 0 Then Me.NotificationText &= telerikNode.Text & vbCrLf
                    End If
                End If

            Catch ex As Exception
                Dim description = $"An error occurred while setting the Menu Option Count for Menu Section '{menuSectionName}', Menu Option '{menuOption}'"
                App.MainForm.LogHandledWindowsException("LeftMenu.SetMenuOptionCount", description, $"menuSection = {menuSectionName}, menuOption = {menuOption}", ex)
                MessageBoxHelper.ShowOK(description, False)
            End Try
        End Sub

        ''' <summary>
        ''' Walks sub-section headers in order and returns the first option with a matching name, so
        ''' a name repeated under two sub-sections always resolves to the earlier one.
        ''' </summary>
        Private Function FindMenuOption(ByVal telerikTreeView As RadTreeView, ByVal menuOption As String) As RadTreeNode
            Dim telerikTreeNode As RadTreeNode

            For Each childTreeNode As RadTreeNode In telerikTreeView.Nodes
                telerikTreeNode = Me.RecurseTreeViewNodes(childTreeNode, menuOption)
                If telerikTreeNode IsNot Nothing Then Return telerikTreeNode
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Despite the name, looks only at the direct children of the given node, which is enough
        ''' because options sit exactly one level below the sub-section headers.
        ''' </summary>
        Private Function RecurseTreeViewNodes(ByVal parentTelerikTreeNode As RadTreeNode, ByVal menuOption As String) As RadTreeNode
            For Each telerikTreeNode As RadTreeNode In parentTelerikTreeNode.Nodes
                If telerikTreeNode.Name = menuOption Then Return telerikTreeNode
            Next

            Return Nothing
        End Function

        Private Sub SelectedNodeChanged(sender As Object, e As RadTreeViewEventArgs)
            ' Level 0 nodes are sub-section headers and are ignored; level 1 nodes are options.
            If e.Node IsNot Nothing AndAlso e.Node.Level = 1 Then
                RaiseEvent MenuItemSelected(sender, New MenuItemSelectedEventArgs(e.Node.Name))
                ' Clearing the selection means a later click on the same option changes the
                ' selection again and raises the event again.
                e.Node.Selected = False
            End If
        End Sub

        Public Overrides Sub ApplyFullAccess()
            Me.Enabled = True
            ' Enabled and Visible are both restored here.
            Me.Visible = True ' shown again after a modal screen hid it
        End Sub

        ''' <summary>
        ''' Read-only disables the menu but leaves its visibility unchanged.
        ''' </summary>
        Public Overrides Sub ApplyReadOnly()
            Me.Enabled = False
        End Sub


    End Class

    ''' <summary>
    ''' Adds nothing to BaseMenuOption; it marks the leaf items the tree shows as selectable nodes.
    ''' </summary>
    Public Class MenuOption
        Inherits BaseMenuOption

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    ''' <summary>
    ''' Holds both direct options and sub-sections; LeftMenu renders only the sub-sections' options,
    ''' but HasMenuItem counts both.
    ''' </summary>
    Public Class MenuSection
        Inherits BaseMenuOption

        Public Sub New()
            MyBase.New()
            Me.MenuOptions = New List(Of MenuOption)
            ' MenuList gives the sub-sections lookup by name through its default indexer.
            Me.MenuSubSections = New MenuList(Of MenuSubSection)
        End Sub

        Public Property Caption As String
        Public Property MenuOptions As List(Of MenuOption)
        Public Property MenuSubSections As MenuList(Of MenuSubSection)

        Public Sub AddMenuOption(ByVal menuOption As MenuOption)
            Me.MenuOptions.Add(menuOption)
        End Sub

        Public Sub AddSubSection(ByVal viewSection As MenuSubSection)
            Me.MenuSubSections.Add(viewSection)
        End Sub

        ''' <summary>
        ''' Returns True if the section or any sub-section has at least one option, before any
        ''' IsExcludeLeftMenu filtering.
        ''' </summary>
        Public Function HasMenuItem() As Boolean
            If Me.MenuOptions.Count > 0 Then Return True
            For Each subSection As MenuSubSection In Me.MenuSubSections
                If subSection.MenuOptions.Count > 0 Then Return True
            Next
            Return False
        End Function

    End Class

    Public Class MenuSubSection
        Inherits BaseMenuOption

        Public Sub New()
            MyBase.New()
            Me.MenuOptions = New List(Of MenuOption)
        End Sub

        Public Property MenuOptions As List(Of MenuOption)

        Public Sub AddMenuOption(ByVal menuOption As MenuOption)
            ' An option with a DatabaseID is kept only when it equals the current user's
            ' DatabaseID; an option without one is always kept. For example, ID 2 is dropped for a
            ' user on database 1.
            If If(menuOption.DatabaseID.HasValue, menuOption.DatabaseID = WFSV.CurrentUser.DatabaseID, True) Then
                Me.MenuOptions.Add(menuOption)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A List that can also be indexed by item Name as well as by position.
    ''' </summary>
    Public Class MenuList(Of T As BaseMenuOption)
        Inherits List(Of T)

        Public Sub New()
            MyBase.New()
        End Sub

        Default Public Overloads Property Item(ByVal menuItemName As String) As T
            Get
                ' Returns the first item with that Name, or Nothing when none matches.
                Return Me.Where(Function(listItem) listItem.Name = menuItemName) _
                         .Select(Function(listItem) listItem) _
                         .FirstOrDefault
            End Get
            Set(ByVal value As T)
                ' Replaces only the first item with that Name; an unknown name is silently ignored
                ' rather than added.
                Dim itemIndex As Integer = Me.FindIndex(Function(listItem) listItem.Name = menuItemName)
                If itemIndex >= 0 Then Me(itemIndex) = value
            End Set
        End Property

    End Class

End Namespace
