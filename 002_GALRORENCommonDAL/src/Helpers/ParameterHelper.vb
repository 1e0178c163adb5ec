Option Infer Off
Option Explicit On
Option Strict On

Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Helpers
Public Module ParameterHelper

  Public Function CreateParameter(fieldName As String, sqlType As SqlDbType, Optional direction As ParameterDirection = ParameterDirection.Input, Optional value As Object = Nothing) As SqlParameter
    Dim result As New SqlParameter With {.ParameterName = $"@{ fieldName }", .Direction = direction}
    result.SqlDbType = sqlType
    If value Is Nothing Then
      If result.SqlDbType.Equals(SqlDbType.Bit) Then
        result.Value = False
      Else
        result.Value = DBNull.Value
      End If
    Else
      result.Value = value
    End If
    Return result
  End Function

  Friend Function ParameterText(procName As String, sqlParameters As List(Of SqlParameter)) As String
    Dim result As New Text.StringBuilder
    result.Append($"EXEC dbo.{ procName }")
    If sqlParameters?.Count > 0 Then
      For Each prm As SqlParameter In sqlParameters
        ' Compares by reference with the first item, so a comma comes before each later parameter.
        If prm IsNot sqlParameters(0) Then
          result.Append(",")
        End If
        result.Append(" ")
        result.Append($"{ prm.ParameterName }=")
        If prm.Value Is DBNull.Value Then
          result.Append("NULL")
        Else
          Dim txt As String
          If prm.SqlDbType = SqlDbType.VarChar OrElse prm.SqlDbType = SqlDbType.NVarChar OrElse prm.SqlDbType = SqlDbType.Time Then
            txt = $"'{ prm.Value }'"
          ElseIf prm.SqlDbType = SqlDbType.Date Then
            ' Dates and date-times are written in ISO order; Bit values are written as 0 or 1, and
            ' other types are written unquoted.
            txt = $"'{ CDate(prm.Value):yyyy-MM-dd}'"
          ElseIf prm.SqlDbType = SqlDbType.DateTime Then
            txt = $"'{ CDate(prm.Value):yyyy-MM-dd HH:mm:ss}'"
          ElseIf prm.SqlDbType = SqlDbType.Bit Then
            txt = $"{ CInt(prm.Value) }"
          Else
            txt = $"{ prm.Value }"
          End If
          result.Append(txt)
        End If
      Next
    End If
    Return result.ToString
  End Function

End Module
End Namespace
