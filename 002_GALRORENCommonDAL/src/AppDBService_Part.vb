Option Infer Off
Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Silos

Partial Public Class AppDBService

  Public Property DBConnection As Connection

  Public ReadOnly Property VATType_IsInstantiated As Boolean
    Get
      Return _vATType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property VATType() As Silos.VATType.API
    Get
      If _vATType Is Nothing Then
        _vATType = New Silos.VATType.API(DBConnection.AppDbCredentials)
      End If
      _vATType_IsInstantiated = True
      Return _vATType
    End Get
  End Property
  Public ReadOnly Property WebsiteAction_IsInstantiated As Boolean
    Get
      Return _websiteAction_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WebsiteAction() As Silos.WebsiteAction.API
    Get
      If _websiteAction Is Nothing Then
        _websiteAction = New Silos.WebsiteAction.API(DBConnection.AppDbCredentials)
      End If
      _websiteAction_IsInstantiated = True
      Return _websiteAction
    End Get
  End Property
  Public ReadOnly Property WorkflowType_IsInstantiated As Boolean
    Get
      Return _workflowType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WorkflowType() As Silos.WorkflowType.API
    Get
      If _workflowType Is Nothing Then
        _workflowType = New Silos.WorkflowType.API(DBConnection.AppDbCredentials)
      End If
      _workflowType_IsInstantiated = True
      Return _workflowType
    End Get
  End Property
  Public ReadOnly Property YNAnswer_PassFail_IsInstantiated As Boolean
    Get
      Return _yNAnswer_PassFail_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property YNAnswer_PassFail() As Silos.YNAnswer_PassFail.API
    Get
      If _yNAnswer_PassFail Is Nothing Then
        _yNAnswer_PassFail = New Silos.YNAnswer_PassFail.API(DBConnection.AppDbCredentials)
      End If
      _yNAnswer_PassFail_IsInstantiated = True
      Return _yNAnswer_PassFail
    End Get
  End Property
  Public ReadOnly Property YNAnswer_YesNo_IsInstantiated As Boolean
    Get
      Return _yNAnswer_YesNo_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property YNAnswer_YesNo() As Silos.YNAnswer_YesNo.API
    Get
      If _yNAnswer_YesNo Is Nothing Then
        _yNAnswer_YesNo = New Silos.YNAnswer_YesNo.API(DBConnection.AppDbCredentials)
      End If
      _yNAnswer_YesNo_IsInstantiated = True
      Return _yNAnswer_YesNo
    End Get
  End Property
End Class
