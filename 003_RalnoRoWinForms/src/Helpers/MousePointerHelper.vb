' Tracks six independent busy flags (data access, UI, reporting, process, email and custom) and
' shows a wait cursor on the first form in Application.OpenForms while any of them is set. Each
' Show/Hide pair sets its own flag and then calls ApplyCursor. ApplyCursor works out the combined
' state through CurrentCursor and compares it with LastCursor, so the form is touched only when
' that state changes. All of this state is shared, so overlapping work from different areas keeps
' the hourglass until every area has hidden its own. Cursor changes happen only on the thread
' recorded as WFSV.MainThreadId.
Imports RalnoRo.WinForms.Settings

Namespace Helpers
    Public Class MousePointerHelper

#Region "PUBLIC ENUMS"

        ''' <summary>
        ''' The declaration order matters: Active is 0 and HourGlass is 1, and CurrentCursor picks
        ''' the busy state by taking the maximum.
        ''' </summary>
        Public Enum CursorType
            Active
            HourGlass
        End Enum

#End Region

#Region "PRIVATE MEMBERS"

        ''' <summary>
        ''' There is one flag per area. Each starts as Active, the enum's zero value.
        ''' </summary>
        Private Shared _dalCursor, _uiCursor, _reportingCursor, _processCursor, _emailCursor, _customCursor As CursorType
        ''' <summary>
        ''' Holds the state last acted on. It also starts as Active, so the first Show call is the
        ''' one that changes the cursor.
        ''' </summary>
        Friend Shared Property LastCursor As CursorType

#End Region

#Region "PUBLIC PROPERTIES"

        Public Shared ReadOnly Property CurrentCursor As CursorType
            Get
                Dim cursorList As New List(Of CursorType) From {
                    _dalCursor,
                    _uiCursor,
                    _reportingCursor,
                    _processCursor,
                    _emailCursor,
                    _customCursor
                    }
                ' For example, flags of Active, HourGlass, Active, Active, Active, Active give
                ' HourGlass; only six Active flags give Active.
                Return cursorList.Max
            End Get
        End Property

#End Region

#Region "PUBLIC FUNCTIONS"

        Public Shared Sub ShowDALHourGlass()
            _dalCursor = CursorType.HourGlass
            ApplyCursor()
        End Sub

        Public Shared Sub HideDALHourGlass()
            _dalCursor = CursorType.Active
            ApplyCursor()
        End Sub

        Public Shared Sub ShowUIHourGlass()
            _uiCursor = CursorType.HourGlass
            ApplyCursor()
        End Sub

        Public Shared Sub HideUIHourGlass()
            _uiCursor = CursorType.Active
            ApplyCursor()
        End Sub

        Public Shared Sub ShowReportingHourGlass()
            _reportingCursor = CursorType.HourGlass
            ApplyCursor()
        End Sub

        Public Shared Sub HideReportingHourGlass()
            _reportingCursor = CursorType.Active
            ApplyCursor()
        End Sub

        Public Shared Sub ShowProcessHourGlass()
            _processCursor = CursorType.HourGlass
            ApplyCursor()
        End Sub

        Public Shared Sub HideProcessHourGlass()
            _processCursor = CursorType.Active
            ApplyCursor()
        End Sub

        Public Shared Sub ShowEmailHourGlass()
            _emailCursor = CursorType.HourGlass
            ApplyCursor()
        End Sub

        Public Shared Sub HideEmailHourGlass()
            _emailCursor = CursorType.Active
            ApplyCursor()
        End Sub

        Public Shared Sub ShowCustomHourGlass()
            _customCursor = CursorType.HourGlass
            ApplyCursor()
        End Sub

        Public Shared Sub HideCustomHourGlass()
            _customCursor = CursorType.Active
            ApplyCursor()
        End Sub

#End Region

#Region "PRIVATE FUNCTIONS"

        Private Shared Sub ApplyCursor()
            ' Calls from other threads, or made before the main thread id is recorded, return
            ' here, but the flag they set stays and is applied by the next main-thread call.
            If WFSV.MainThreadId Is Nothing OrElse Threading.Thread.CurrentThread.ManagedThreadId <> WFSV.MainThreadId _
                Then Exit Sub
            If LastCursor <> CurrentCursor _
                Then
                ' The new state is recorded before the form lookup, so a skipped or failed update
                ' still counts as applied until the combined state changes again.
                LastCursor = CurrentCursor
                Try
                    Dim FrontmostForm As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault()
                    ' A Telerik message box form is left alone and keeps its own cursor.
                    If FrontmostForm Is Nothing _
                        OrElse TypeOf FrontmostForm Is Telerik.WinControls.RadMessageBoxForm _
                        Then Exit Sub
                    If CurrentCursor = CursorType.HourGlass _
                        Then
                        FrontmostForm.Cursor = Cursors.WaitCursor
                    Else
                        FrontmostForm.Cursor = Cursors.Default
                    End If
                Catch
                End Try
            End If
        End Sub

#End Region

    End Class
End Namespace
