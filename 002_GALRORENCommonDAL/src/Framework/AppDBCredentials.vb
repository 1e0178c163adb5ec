Option Infer Off
Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants

Namespace Framework
''' <summary>
''' Connection details passed to OpenConn on every silo request.
''' </summary>
Public Class AppDBCredentials
  Public Property DatabaseID As Integer?
  Public Property APPNAMESPACE As String
  Public Property Server As String
  Public Property ServerShortName As String
  Public Property Database As String
  Public Property UserName As String
  Public Property Password As String
  Public Property IsAzure As Boolean
End Class
End Namespace
