Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Helpers
''' <summary>
''' This holds nine separate permission layers for one control. The effective permission is the
''' highest enum value among them.
''' </summary>
Public Class ControlPermissionHelper

#Region " Declarations "
  Private _modalPermissionType As PermissionType = PermissionType.FullAccess
  Private _runtimePermissionType As PermissionType = PermissionType.FullAccess
  Private _designPermissionType As PermissionType = PermissionType.FullAccess
  Private _securityPermissionType As PermissionType = PermissionType.FullAccess
  Private _appInstancePermissionType As PermissionType = PermissionType.FullAccess
  Private _statePermissionType As PermissionType = PermissionType.FullAccess
  Private _dependencyPermissionType As PermissionType = PermissionType.FullAccess
  Private _cascadePermissionType As PermissionType = PermissionType.FullAccess
  Private _superFilterPermissionType As PermissionType = PermissionType.FullAccess
  Private _securityGroup As String = Nothing
  Private _isStateGoverned As Boolean = False

  Friend control As IPermissionable
  Friend Property LastPermissionType As PermissionType

  Public ReadOnly Property CurrentPermissionType As PermissionType
    Get

      Dim permissionTypes As New List(Of Integer)
      permissionTypes.Add(Me.ModalPermissionType)
      permissionTypes.Add(Me.RuntimePermissionType)
      If IsDesignApplied() Then permissionTypes.Add(Me.DesignPermissionType)
      permissionTypes.Add(Me.SecurityPermissionType)
      permissionTypes.Add(Me.AppInstancePermissionType)
      permissionTypes.Add(Me.StatePermissionType)
      permissionTypes.Add(Me.DependencyPermissionType)
      permissionTypes.Add(Me.CascadePermissionType)
      permissionTypes.Add(Me.SuperFilterLockPermissionType)

      ' Lowering one layer changes nothing while another layer stays higher.
      CurrentPermissionType = permissionTypes.Max
    End Get
  End Property

  Public ReadOnly Property IsModal As Boolean
    Get
      ' True only when the modal layer is ReadOnly or AccessDenied.
      Return Me.ModalPermissionType = PermissionType.ReadOnly Or Me.ModalPermissionType = PermissionType.AccessDenied
    End Get
  End Property

  ''' <summary>
  ''' Modal, Dependency, Runtime, SuperFilterLock, Cascade and AppInstance reapply at once. After
  ''' setting Design, Security or State, call ApplyPermissionType yourself.
  ''' </summary>
  Public Property ModalPermissionType As PermissionType
    Get
      Return _modalPermissionType
    End Get
    Set(value As PermissionType)
      _modalPermissionType = value
      control.ApplyPermissionType()
    End Set
  End Property

  Public Property DesignPermissionType As PermissionType
    Get
      Return _designPermissionType
    End Get
    Set(value As PermissionType)
      _designPermissionType = value
    End Set
  End Property

  Public Property StatePermissionType As PermissionType
    Get
      Return _statePermissionType
    End Get
    Set(value As PermissionType)
      ' The state layer only ever rises. ResetState is the only way to lower it, and it does not
      ' reapply.
      _isStateGoverned = True
      If value > _statePermissionType Then
        _statePermissionType = value
      End If
    End Set
  End Property

  Public Property DependencyPermissionType As PermissionType
    Get
      Return _dependencyPermissionType
    End Get
    Set(value As PermissionType)
      _dependencyPermissionType = value
      _isStateGoverned = True
      control.ApplyPermissionType()
    End Set
  End Property

  Public Property RuntimePermissionType As PermissionType
    Get
      Return _runtimePermissionType
    End Get
    Set(value As PermissionType)
      _runtimePermissionType = value
      control.ApplyPermissionType()
    End Set
  End Property

  Friend Property SecurityPermissionType As PermissionType
    Get
      Return _securityPermissionType
    End Get
    Set(value As PermissionType)
      _securityPermissionType = value
    End Set
  End Property

  Public Property SuperFilterLockPermissionType As PermissionType
    Get
      Return _superFilterPermissionType
    End Get
    Set(value As PermissionType)
      _superFilterPermissionType = value
      control.ApplyPermissionType()
    End Set
  End Property

  Public Property CascadePermissionType As PermissionType
    Get
      Return _cascadePermissionType
    End Get
    Set(value As PermissionType)
      _cascadePermissionType = value
      control.ApplyPermissionType()
    End Set
  End Property

  Public Property AppInstancePermissionType As PermissionType
    Get
      Return _appInstancePermissionType
    End Get
    Set(value As PermissionType)
      _appInstancePermissionType = value
      control.ApplyPermissionType()
    End Set
  End Property

  Public Property SecurityGroup As String
    Get
      Return _securityGroup
    End Get
    Set(value As String)
      _securityGroup = value

      ' The lookup is skipped for an empty group or when no user is logged in. Clearing the group
      ' leaves the security layer at its previous value.
      If SecurityGroup IsNot Nothing AndAlso SecurityGroup <> "" AndAlso WFSV.IsUserLoggedIn = True Then

        Dim securityGroupPermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType(SecurityGroup, False)
        ' This writes through the helper the control exposes, not necessarily Me.
        control.ControlPermissionHelper.SecurityPermissionType = securityGroupPermissionType

      End If
    End Set
  End Property

#End Region 'Declarations

#Region " Constructor "

  ''' <summary>
  ''' control must not be Nothing, because most setters call into it.
  ''' </summary>
  Sub New(control as IPermissionable)
    Me.control = control
  End Sub

#End Region 'Constructor

#Region " Methods "

  Public Sub ResetState()
    _statePermissionType = PermissionType.FullAccess
    _isStateGoverned = True
  End Sub

  ''' <summary>
  ''' The design layer marks a display box: it locks a control only while nothing treats it as an
  ''' input. A filter, a required control (its label's asterisk), a control that the screen's
  ''' state or dependency code takes (ResetState, State, Dependency) and one whose changes the
  ''' screen handles (TextChanged, ToggleStateChanged ...: Client Report Text's boxes) follow their
  ''' other layers, which still lock or hide it. A control's hidden design names (Hidden, Deny ...) leave it
  ''' outside the design layer, shown; only grid columns and tabs are hidden by their design. A required grid column
  ''' is an input column too, whatever its design (Stock Locations' name, Manufacturer Models' type and model, Nominal Codes' code and name),
  ''' and so is one that the screen's state code takes in a grid whose cell changes the screen handles (CellValueChanged: the
  ''' Consignment Asset Transfers' and Stocktake Add's Selected? ticks; Conveyor Lanes' flags, which its state code only hides, keep their read-only design).
  ''' </summary>
  Private Function IsDesignApplied() As Boolean
    If control.IsFilter Then Return False
    Dim column = TryCast(control, RalnoRo.WinForms.Controls.Grids.GridColumn)
    If column IsNot Nothing AndAlso (column.IsRequired OrElse _isStateGoverned AndAlso column.Grid IsNot Nothing AndAlso IsChangeHandled(column.Grid)) Then Return False
    Dim baseControl = TryCast(control, RalnoRo.WinForms.Controls.Base.BaseControl)
    If baseControl Is Nothing Then Return True
    ' A full-access design adds nothing, so the handlers (found by reflection, on every read) are looked for last.
    Return Not baseControl.IsRequired AndAlso Not _isStateGoverned AndAlso _designPermissionType <> PermissionType.AccessDenied AndAlso
      _designPermissionType <> PermissionType.FullAccess AndAlso Not IsChangeHandled(baseControl)
  End Function

  ''' <summary>True where a handler is attached to the control's change event (the event's backing field).</summary>
  Private Shared Function IsChangeHandled(baseControl As RalnoRo.WinForms.Controls.Base.BaseControl) As Boolean
    Dim type = baseControl.GetType()
    Do Until type Is GetType(RalnoRo.WinForms.Controls.Base.BaseControl)
      For Each eventName In {"TextChanged", "ToggleStateChanged", "SelectedValueChanged", "ValueChanged", "CellValueChanged"}
        Dim field = type.GetField(eventName & "Event", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
        If field IsNot Nothing AndAlso field.GetValue(baseControl) IsNot Nothing Then Return True
      Next
      type = type.BaseType
    Loop
    Return False
  End Function

  Public Sub ApplyPermissionType()
    control.ApplyPermissionType()
  End Sub

#End Region 'Methods

End Class
End Namespace
