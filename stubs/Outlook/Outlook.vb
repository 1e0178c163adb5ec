' Stand-in for Microsoft.Office.Interop.Outlook: there is no Outlook or COM on this machine. The
' "current explorer selection" is the set of mail files (.msg, .eml) in a selection folder: the
' folder named by the OUTLOOK_SELECTION_DIR environment variable, else OutlookSelection under the
' temp folder. Only the members the program calls exist (Application.ActiveExplorer.Selection,
' MailItem.Subject and MailItem.SaveAs).
Imports System.IO

Namespace Microsoft.Office.Interop.Outlook

  Public Class Application

    Public Function ActiveExplorer() As Explorer
      Return New Explorer(SelectionFolder())
    End Function

    Friend Shared Function SelectionFolder() As String
      Dim folder As String = Environment.GetEnvironmentVariable("OUTLOOK_SELECTION_DIR")
      If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "OutlookSelection")
      Return folder
    End Function

  End Class

  Public Class Explorer

    Private ReadOnly _folder As String

    Friend Sub New(folder As String)
      _folder = folder
    End Sub

    ''' <summary>
    ''' The mail files of the selection folder, in name order; empty when the folder is missing.
    ''' </summary>
    Public ReadOnly Property Selection As Selection
      Get
        Dim mails As New List(Of MailItem)
        If Directory.Exists(_folder) Then
          For Each file As String In Directory.GetFiles(_folder).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase)
            Dim extension As String = Path.GetExtension(file).ToLowerInvariant
            If extension = ".msg" OrElse extension = ".eml" Then mails.Add(New MailItem(file))
          Next
        End If
        Return New Selection(mails)
      End Get
    End Property

  End Class

  Public Class Selection
    Implements IEnumerable

    Private ReadOnly _items As List(Of MailItem)

    Friend Sub New(items As List(Of MailItem))
      _items = items
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _items.Count
      End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return _items.GetEnumerator()
    End Function

  End Class

  Public Class MailItem

    Private ReadOnly _file As String

    Friend Sub New(file As String)
      _file = file
    End Sub

    ''' <summary>
    ''' The Subject header of an .eml file; otherwise the file name without its extension.
    ''' </summary>
    Public ReadOnly Property Subject As String
      Get
        If Path.GetExtension(_file).Equals(".eml", StringComparison.OrdinalIgnoreCase) Then
          For Each line As String In File.ReadLines(_file)
            If line.Length = 0 Then Exit For
            If line.StartsWith("Subject:", StringComparison.OrdinalIgnoreCase) Then Return line.Substring(8).Trim
          Next
        End If
        Return Path.GetFileNameWithoutExtension(_file)
      End Get
    End Property

    ''' <summary>
    ''' Writes the mail to the path (the type argument of the real call is accepted and ignored:
    ''' the file is saved as it is).
    ''' </summary>
    Public Sub SaveAs(path As String, Optional type As Object = Nothing)
      File.Copy(_file, path, True)
    End Sub

  End Class

End Namespace
