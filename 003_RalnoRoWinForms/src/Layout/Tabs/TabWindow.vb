' A screen window used as the content of a tab, created with no document strip buttons and zero
' size, that can count the controls a user may change. The count comes from a depth-first walk of
' the control tree that collects permissioned, tab-stop controls.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

Namespace Layout.Tabs
Public Class TabWindow
    Inherits ScreenWindow
    Public Property Tab As Tab
    Public Sub New(name As String, title As String)
        MyBase.New(name, title)
        MyBase.DocumentButtons = DocumentStripButtons.None
        MyBase.Height = 0
        MyBase.Width = 0
    End Sub

    Public Function GetEditableControlCount() As Integer
        Dim l = New List(Of Control)
        Try
            l = GetEditableControlListRecursive(l, Me)
            Return l.Count
        Finally
            l = Nothing
        End Try

    End Function

    Public Function GetEditableControlListRecursive(editableControlList As List(Of Control), parentControl As Control) As List(Of Control)
        If (parentControl Is Nothing) Then
            Return editableControlList
        End If
        ' Labels and controls without IPermissionable or TabStop are not counted themselves, but
        ' their children are still visited below.
        If Not TypeOf parentControl Is Label AndAlso TypeOf parentControl Is IPermissionable AndAlso parentControl.TabStop Then
            If CType(parentControl, IPermissionable).ControlPermissionHelper.CurrentPermissionType = Security.PermissionType.FullAccess Then
                editableControlList.Add(parentControl)
            ElseIf CType(parentControl, IPermissionable).ControlPermissionHelper.CurrentPermissionType = Security.PermissionType.ReadOnly Then
                ' With read-only permission, only buttons that are not data actions count as
                ' editable.
                If TypeOf parentControl Is Buttons.Button AndAlso Not DirectCast(parentControl, Buttons.Button).IsDataAction Then
                    editableControlList.Add(parentControl)
                End If
            End If
        End If
        For Each ci In parentControl.Controls
            ' The same list is filled in place, so the returned value can be ignored here.
            GetEditableControlListRecursive(editableControlList, DirectCast(ci, Control))
        Next
        Return editableControlList
    End Function

End Class
End Namespace
