Imports RalnoRo.WinForms.Security

Namespace Settings

    ''' <summary>
    ''' Settings and state shared by the whole screen framework: the logged-in user, the tab
    ''' shortcuts, the event suppression flag and the user activity log.
    ''' </summary>
    Public Module WFSV

        Public Property AppTitle As String = "RalnoRo"

        Public Property CurrentUser As DBUser

        Public ReadOnly Property IsUserLoggedIn As Boolean
            Get
                Return CurrentUser IsNot Nothing AndAlso CurrentUser.SecurityContext IsNot Nothing
            End Get
        End Property

        ''' <summary>While True, control events are not passed on to the screens.</summary>
        Public Property IsSuppressEvents As Boolean = False

        Public Property IsAutoCollapseLeftMenu As Boolean = False
        Public Property IsAutoCollapseFilterPanel As Boolean = False

        Public Property CloseTabKeys As Keys = Keys.W
        Public Property CloseTabModifiers As Keys = Keys.Control
        Public Property NextTabKeys As Keys = Keys.Tab
        Public Property NextTabModifiers As Keys = Keys.Control
        Public Property PrevTabKeys As Keys = Keys.Tab
        Public Property PrevTabModifiers As Keys = Keys.Control Or Keys.Shift

        ''' <summary>Set by the host on its UI thread; until then the hourglass is only recorded.</summary>
        Public Property MainThreadId As Integer?

        ''' <summary>Writes one line to the user activity log; the host may replace it.</summary>
        Public LogUserActivity As Action(Of String) = AddressOf AddUserActivity

        Public ReadOnly UserActivityLog As New List(Of String)

        Private Const USER_ACTIVITY_LOG_LIMIT As Integer = 100

        Private Sub AddUserActivity(activity As String)
            SyncLock UserActivityLog
                UserActivityLog.Add($"{Now:HH:mm:ss} {activity}")
                If UserActivityLog.Count > USER_ACTIVITY_LOG_LIMIT Then UserActivityLog.RemoveAt(0)
            End SyncLock
        End Sub

    End Module

End Namespace
