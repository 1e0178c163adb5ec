Imports RalnoRo.WinForms.Base

Namespace Settings

''' <summary>
''' These are user-scoped settings. ApplicationSettingsBase finds a setting by its property name, so
''' each key constant must equal its property name, for example "AppWindowLoc" for AppWindowLoc.
''' Setters change values in memory only, and the values persist when Save is called.
''' </summary>
Public Class PersistentSettings
    Inherits System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Each property's getter and setter use the same constant, so both accessors always address
    ''' one key and cannot drift to different keys.
    ''' </summary>
    Private Const SETTINGS_LAST_APPLICATION_BACK_COLOR As String = "LastApplicationBackColor"
    Private Const SETTINGS_LAST_DATABASE_USER As String = "LastDatabaseUser"
    Private Const SETTINGS_LAST_APP_INSTANCE As String = "LastAppInstance"
    ''' <summary>
    ''' This constant has no As clause, but it still takes the String type from its literal, like
    ''' the typed constants above.
    ''' </summary>
    Private Const SETTINGS_LAST_DATABASE_SERVER = "LastDatabaseServer"
    Private Const SETTINGS_LAST_DATABASE As String = "LastDatabase"

    ''' <summary>
    ''' The three window constants are separate keys, so state, size and location are read and
    ''' written independently of one another.
    ''' </summary>
    Private Const SETTINGS_APP_WINDOW_STATE = "AppWindowState"
    Private Const SETTINGS_APP_WINDOW_SIZE = "AppWindowSize"
    Private Const SETTINGS_APP_WINDOW_LOCATION = "AppWindowLoc"


    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("5536911")> _
    Public Property LastApplicationBackColor() As Nullable(Of System.Drawing.Color)
        Get
            ' The stored item is first read as a plain Color, so it can be compared against the
            ' sentinel color before any nullable conversion happens.
            Dim val As Drawing.Color = Me.Item(SETTINGS_LAST_APPLICATION_BACK_COLOR)
            ' A stored color of ARGB (0, 84, 124, 143) reads back as Nothing, so callers treat it
            ' as no saved color.
            If val = System.Drawing.Color.FromArgb(0, 84, 124, 143) Then
                ' Returning Nothing from this Nullable property gives a value whose HasValue is
                ' False, not an empty Color.
                Return Nothing
            End If
            ' Any other stored color is unboxed again into Nullable(Of Color), so a saved ARGB
            ' (255, 10, 20, 30) comes back with HasValue True and that exact color.
            Return CType(Me.Item(SETTINGS_LAST_APPLICATION_BACK_COLOR), System.Nullable(Of Drawing.Color))
        End Get
        Set(ByVal value As Nullable(Of System.Drawing.Color))
            ' The setter writes the nullable as given, without mapping Nothing to the sentinel
            ' color.
            Me.Item(SETTINGS_LAST_APPLICATION_BACK_COLOR) = value
        End Set

    End Property


    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LastAppInstance() As Nullable(Of Int32)
        Get
            ' The stored object is cast straight to Nullable(Of Int32), with no sentinel check,
            ' unlike LastApplicationBackColor.
            Return CType(Me.Item(SETTINGS_LAST_APP_INSTANCE), System.Nullable(Of Int32))
        End Get
        Set(ByVal value As Nullable(Of Int32))
            Me.Item(SETTINGS_LAST_APP_INSTANCE) = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LastDatabaseServer() As String
        Get
            ' CType to String passes a Nothing item through as Nothing, so callers should not
            ' assume a non-empty server name.
            Return CType(Me.Item(SETTINGS_LAST_DATABASE_SERVER), String)
        End Get
        Set(ByVal value As String)
            Me.Item(SETTINGS_LAST_DATABASE_SERVER) = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LastDatabaseUser() As String
        Get
            ' The user name is returned exactly as stored, with no trimming or validation.
            Return CType(Me.Item(SETTINGS_LAST_DATABASE_USER), String)
        End Get
        Set(ByVal value As String)
            Me.Item(SETTINGS_LAST_DATABASE_USER) = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LastDatabase() As String
        Get
            ' The database name is also returned exactly as stored, with the same String cast as
            ' the server and user settings.
            Return CType(Me.Item(SETTINGS_LAST_DATABASE), String)
        End Get
        Set(ByVal value As String)
            Me.Item(SETTINGS_LAST_DATABASE) = value
        End Set
    End Property

    ''' <summary>
    ''' Until the user has a saved value, this setting and the next two use their defaults:
    ''' maximized, 1280 by 768, at 150, 150.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Maximized")> _
    Public Property AppWindowState() As System.Windows.Forms.FormWindowState
        Get
            ' The stored value is unboxed into the FormWindowState enum, and the base class
            ' converts the default text "Maximized" to the matching enum member.
            Return CType(Me.Item(SETTINGS_APP_WINDOW_STATE), System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As System.Windows.Forms.FormWindowState)
            ' Any FormWindowState, including Minimized, is stored as given, because nothing here
            ' filters the value.
            Me.Item(SETTINGS_APP_WINDOW_STATE) = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1280, 768")> _
    Public Property AppWindowSize() As System.Drawing.Size
        Get
            ' The base class converts the default text "1280, 768" into a Size with Width 1280 and
            ' Height 768 before this unboxing.
            Return CType(Me.Item(SETTINGS_APP_WINDOW_SIZE), System.Drawing.Size)
        End Get
        Set(ByVal value As System.Drawing.Size)
            Me.Item(SETTINGS_APP_WINDOW_SIZE) = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("150, 150")> _
    Public Property AppWindowLoc() As System.Drawing.Point
        Get
            ' The default text "150, 150" becomes a Point with X 150 and Y 150, and no check keeps
            ' it inside the visible screen.
            Return CType(Me.Item(SETTINGS_APP_WINDOW_LOCATION), System.Drawing.Point)
        End Get
        Set(ByVal value As System.Drawing.Point)
            Me.Item(SETTINGS_APP_WINDOW_LOCATION) = value
        End Set
    End Property


End Class

End Namespace
