' Lets a wrapped ListBox accept drops in one of two modes chosen at construction: files and
' Outlook mails dragged in from outside, or list items dragged between list boxes through a
' Telerik RadDragDropService. In outside mode, dropped file paths are added as items directly,
' while dropped mails are first saved as .msg files in the temp folder and their paths are added.
' In service mode, a mouse press on a selected item starts the drag and PreviewDragOver decides
' where it may land. PreviewDragDrop then raises Drop and removes the item from the source list
' unless a handler cancels. The optional unique flag skips paths already in the list.
Imports Telerik.WinControls
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Events
Imports System.Linq
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base

Namespace Controls.ListBoxes
    Public Class ListBoxDragDropHelper
        ''' <summary>
        ''' One drag service per helper, used only in service mode and started from
        ''' ListControl_MouseDown.
        ''' </summary>
        Private _dragDropService As New Telerik.WinControls.RadDragDropService
        Private _listBox As ListBox
        Private _isDisposed As Boolean
        ''' <summary>
        ''' When True, a dropped path whose text already matches an item in the list is skipped
        ''' rather than added twice.
        ''' </summary>
        Private _isUnique As Boolean = False

        ''' <summary>
        ''' Raised before a moved item leaves the source list; setting Cancel keeps it there.
        ''' </summary>
        Public Event Drop(sender As Object, e As CancellableDropEventArgs)

        Public Sub New(listBox As ListBox, Optional ByVal useExternalSource As Boolean = False, Optional ByVal dragDropUniqueValues As Boolean = False)
            _listBox = listBox
            ' The inner list element accepts drops in both modes; the flag below only chooses
            ' which handlers answer them.
            _listBox.TelerikListControl.ListElement.AllowDrop = True
            _isUnique = dragDropUniqueValues
            If useExternalSource Then
                AddHandler _listBox.DragEnter, AddressOf ListBox_DragEnter
                AddHandler _listBox.DragDrop, AddressOf ListBox_DragDrop
            Else
                AddHandler _dragDropService.PreviewDragOver, AddressOf DragDropService_PreviewDragOver
                AddHandler _dragDropService.PreviewDragDrop, AddressOf DragDropService_PreviewDragDrop
            End If

            ' This is the way to access the Telerik List Box
            AddHandler _listBox.TelerikListControl.MouseDown, AddressOf ListControl_MouseDown
        End Sub

        ''' <summary>
        ''' Detaches all four drag handlers whichever mode was chosen; removing a handler that was
        ''' never attached raises no error in VB, so the same call serves both modes.
        ''' </summary>
        Public Sub RemoveHandlers()

            RemoveHandler _listBox.DragEnter, AddressOf ListBox_DragEnter
            RemoveHandler _listBox.DragDrop, AddressOf ListBox_DragDrop
            RemoveHandler _dragDropService.PreviewDragOver, AddressOf DragDropService_PreviewDragOver
            RemoveHandler _dragDropService.PreviewDragDrop, AddressOf DragDropService_PreviewDragDrop

            ' This is the way to access the Telerik List Box
            RemoveHandler _listBox.TelerikListControl.MouseDown, AddressOf ListControl_MouseDown
        End Sub

        ''' <summary>
        ''' Only the list area, a list row or a tree node accepts a service drag; anywhere else the
        ''' cursor shows no-drop.
        ''' </summary>
        Private Sub DragDropService_PreviewDragOver(ByVal sender As Object, ByVal e As RadDragOverEventArgs)
            e.CanDrop = (TypeOf e.HitTarget Is RadListElement) _
            OrElse (TypeOf e.HitTarget Is RadListVisualItem) _
            OrElse (TypeOf e.HitTarget Is RadTreeNode)
        End Sub
        ''' <summary>
        ''' Outside mode: Copy is offered only for file drops or FileGroupDescriptor virtual-file
        ''' drops, as Outlook supplies for mails. The read-only check runs last, so it overrides
        ''' either.
        ''' </summary>
        Private Sub ListBox_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
            If e.Data.GetDataPresent(DataFormats.FileDrop) Or e.Data.GetDataPresent("FileGroupDescriptor") Then
                e.Effect = DragDropEffects.Copy
            End If
            If _listBox.IsReadOnly Then
                e.Effect = DragDropEffects.None
            End If
        End Sub

        Private Sub ListBox_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
            ' IsCancelDragEvent suppresses exactly one drop: the flag is cleared here and the
            ' dropped data is ignored.
            If _listBox.IsCancelDragEvent Then
                _listBox.IsCancelDragEvent = False
            Else
                If e.Data.GetDataPresent("FileGroupDescriptor") Then

                    Try


                        ' Reads the current Outlook explorer selection through COM interop rather
                        ' than the dropped data. Each selected item is cast to MailItem, so a
                        ' non-mail item throws into the Catch after earlier mails were already
                        ' added.
                        Dim outlook As New Microsoft.Office.Interop.Outlook.Application()
                        Dim savedPaths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

                        For Each mail As Microsoft.Office.Interop.Outlook.MailItem In outlook.ActiveExplorer.Selection
                            ' The subject becomes the file name: "Q3: report?" loses ':' and '?'
                            ' and gives "Q3 report.msg". The ASCII conversion below then drops any
                            ' non-ASCII character, because its replacement fallback is empty.
                            Dim fileName = mail.Subject & ".msg" 'just saving the .msg format.. you can do it with other formats as well.
                            Dim temp As Byte() = Encoding.Default.GetBytes(fileName)
                            fileName = Encoding.UTF8.GetString(temp)
                            For Each ch In Path.GetInvalidFileNameChars()
                                fileName = fileName.Replace(ch, "")
                            Next
                            Dim result As Byte() = Encoding.Convert(Encoding.UTF8, Encoding.GetEncoding(Encoding.ASCII.EncodingName, New EncoderReplacementFallback(String.Empty), New DecoderExceptionFallback()), Encoding.UTF8.GetBytes(fileName))
                            fileName = Encoding.ASCII.GetString(result)
                            ' Mails in one drop whose cleaned subjects match get a numbered
                            ' name, so each keeps its own temp file.
                            Dim destination As String = Path.Combine(Path.GetTempPath(), fileName)
                            ' Numbering restarts from the base name each time: three mails titled
                            ' Invoice become Invoice.msg, Invoice (2).msg and Invoice (3).msg.
                            ' savedPaths covers only this one drop.
                            Dim copyNumber As Integer = 1
                            While savedPaths.Contains(destination)
                                copyNumber += 1
                                destination = Path.Combine(Path.GetTempPath(), String.Format("{0} ({1}).msg", Path.GetFileNameWithoutExtension(fileName), copyNumber))
                            End While

                            ' In unique mode, a mail whose temp path is already listed is neither
                            ' saved nor recorded in savedPaths.
                            If (_isUnique And Not _listBox.TelerikListControl.Items.Any(Function(i) i.Text = destination)) Or (Not _isUnique) Then
                                ' A leftover file with the same name from an earlier drop is
                                ' deleted, so SaveAs writes fresh content.
                                If File.Exists(destination) Then
                                    File.Delete(destination)
                                End If
                                mail.SaveAs(destination)
                                savedPaths.Add(destination)
                                ' The item value is the list count before adding, so values run 0,
                                ' 1, 2 in add order; the bound ListBoxItem carries the path in its
                                ' second field.
                                _listBox.TelerikListControl.Items.Add(New RadListDataItem(destination, _listBox.TelerikListControl.Items.Count) With {.DataBoundItem = New ListBoxItem(Nothing, destination, 0)})
                            End If
                        Next
                    Catch ex As Exception
                        ' Any failure in this block, COM errors included, is logged with the full
                        ' exception and shown once; mails added before the failure stay in the
                        ' list.
                        Dim errorMessage As String = String.Format("{0} attaching the Outlook email(s).{1}{2}If this happens again you may need to restart your computer.", "An error occurred while", vbCrLf, vbCrLf)
                        App.MainForm.LogHandledWindowsException("ListBoxDragDropHelper.ListBox_DragDrop", errorMessage, ex.ToString, ex)
                        MessageBoxHelper.ShowOK(errorMessage, False)
                    End Try
                Else
                    ' Plain file drop: FileDrop yields the full paths as a String array, and each
                    ' path is added under the same uniqueness rule.
                    Dim data = e.Data.GetData(DataFormats.FileDrop)
                    For Each filePath In CType(data, String())
                        If (_isUnique And Not _listBox.TelerikListControl.Items.Any(Function(i) i.Text = filePath)) Or (Not _isUnique) Then
                            _listBox.TelerikListControl.Items.Add(New RadListDataItem(filePath, _listBox.TelerikListControl.Items.Count) With {.DataBoundItem = New ListBoxItem(Nothing, filePath, 0)})
                        End If
                    Next
                End If
                If _listBox.IsReadOnly Then
                    e.Effect = DragDropEffects.None
                End If
            End If
        End Sub

        Private Sub DragDropService_PreviewDragDrop(ByVal sender As Object, ByVal e As RadDropEventArgs)
            ' The dragged row; its Value, read as a nullable Integer, and its Text travel in the
            ' Drop event.
            Dim originalInstance = TryCast(e.DragInstance, RadListVisualItem)
            Dim dataItem = originalInstance.Data
            Dim dataItemValue As Integer? = dataItem.Value
            Dim dataItemText As String = dataItem.Text
            Dim oSender As Control = Nothing
            Dim dropIndex As Integer? = Nothing

            ' This is the way to access the Telerik List Box
            If TypeOf e.HitTarget Is RadListElement Then
                Dim listElement As RadListElement = CType(e.HitTarget, RadListElement)
                ' Dropping on empty list area gives no row index. The owning control is taken two
                ' Parent levels above the Telerik control that hosts the element.
                oSender = listElement.ElementTree.Control.Parent.Parent
                dropIndex = Nothing
            ElseIf TypeOf e.HitTarget Is RadListVisualItem Then
                Dim listData As RadListVisualItem = CType(e.HitTarget, RadListVisualItem)
                oSender = listData.Data.Owner.ElementTree.Control.Parent.Parent
                ' Dropping on a row passes that row's index as the drop position.
                dropIndex = listData.Data.RowIndex
            End If

            ' A tree node target leaves oSender as Nothing, so nothing is raised or removed here.
            If oSender IsNot Nothing Then

                Dim events As New CancellableDropEventArgs(dataItemValue, dataItemText, oSender, dropIndex)
                RaiseEvent Drop(sender, events)
                ' Unless a handler cancels, the item is removed from this helper's list, which
                ' makes the drop a move; adding it on the receiving side is left to Drop handlers.
                If events.Cancel = False Then
                    _listBox.TelerikListControl.Items.Remove(originalInstance.Data)
                End If
            End If
        End Sub

        Private Sub ListControl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            ' Hit-tests the press point; a press on an unselected row starts no drag, so a row
            ' must already be selected before it can be dragged.
            Dim testItem = TryCast(_listBox.TelerikListControl.ListElement.ElementTree.GetElementAtPoint(e.Location), RadListVisualItem)
            If testItem IsNot Nothing AndAlso testItem.Data.Selected = True Then
                _dragDropService.Start(testItem)
            End If
        End Sub

    End Class

End Namespace
