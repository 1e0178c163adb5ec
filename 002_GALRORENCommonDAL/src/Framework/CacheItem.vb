Option Infer Off
Option Explicit On
Option Strict On
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Microsoft.Data.SqlClient
Imports System.Dynamic

Namespace Framework
''' <summary>
''' Carries the result table of one data call together with its outcome; Finalise records any
''' failure and logs it, the message members turn the stored error fields into text, and
''' GetSingleValue reads one field from the first row.
''' </summary>
Public Class CacheItem

#Region "Properties - Private or Internal"

  ''' <summary>
  ''' Nothing means success; Finalise sets it from the SQL error number, from the exception HResult,
  ''' or to -1 for validation and missing-WebUID failures, and Success, IsProcedureNotFound and
  ''' logging all key off it.
  ''' </summary>
  Private Property ErrorNumber As Integer?
  Private Property ErrorType As Constants.Enums.ErrorType
  Private Property ErrorTypeName As String
  ''' <summary>
  ''' Milliseconds, set by Finalise only when a start tick count is passed in.
  ''' </summary>
  Private Property ExecutionTime As Integer?
  Private Property ErrorMessage As String
  Friend Property ProcName As String
  Friend Property RootName As String
  Friend Property RootDisplayName As String
  ''' <summary>
  ''' When set, EventName and ParameterText report this raw select text instead of the procedure
  ''' call, and Finalise skips the performance entry for it.
  ''' </summary>
  Friend Property SelectCommand As String
  Friend Property Parameters As List(Of SqlParameter)
  Friend Property QueryTimeout As Integer
  ''' <summary>
  ''' The table held by the item; every error branch of Finalise clears it, and Data hands out
  ''' copies of it.
  ''' </summary>
  Friend Property MasterData As DataTable
  '...used by the caching infrastructure
  Public Property IsMaxRows As Boolean
  Public Property MaxRows As Integer?
  Public Property CacheItemID As Long

#End Region

#Region "Properties - Public"

  ''' <summary>
  ''' The date and time when this item expires in the cache
  ''' </summary>
  ''' <returns></returns>
  Public Property ExpiryDateTime As Date

  ''' <summary>
  ''' Nothing until a value is assigned through CacheExpiryMins.
  ''' </summary>
  Private _cacheExpiryMins As Integer? = Nothing
  Public Property CacheExpiryMins As Integer?
    Get
      Return _cacheExpiryMins
    End Get
    Set(value As Integer?)
      ' Only a value moves ExpiryDateTime, counted from the moment of assignment: setting 30 at
      ' 10:00 gives 10:30, while setting Nothing keeps the previous expiry; the 0 set by Finalise
      ' makes the expiry the current time.
      If value.HasValue Then
        ExpiryDateTime = DateTime.Now.AddMinutes(value.Value)
      End If
      _cacheExpiryMins = value
    End Set
  End Property

#Region "Properties - Singleton"

  Public ReadOnly Property Data As DataTable
    Get
      ' A copy, so callers can change their table without touching the one held here; Nothing when
      ' there is no table.
      Return MasterData?.Copy
    End Get
  End Property
  Public ReadOnly Property Success As Boolean
    Get
      ' Depends only on ErrorNumber, so a call that returned no rows still counts as a success.
      Return (ErrorNumber Is Nothing)
    End Get
  End Property
  Public ReadOnly Property IsProcedureNotFound As Boolean
    Get
      ' Equals on an unset nullable returns False, so a successful item reports False here.
      Return ErrorNumber.Equals(2812) '...Missing Stored Procedure
    End Get
  End Property
  Public ReadOnly Property RowCount As Integer?
    Get
      ' A missing table gives 0 rather than Nothing, so an item cleared by an error reads as
      ' empty.
      If MasterData IsNot Nothing AndAlso MasterData.Rows IsNot Nothing Then
        Return MasterData.Rows.Count
      Else
        Return 0
      End If
    End Get
  End Property
  Public ReadOnly Property IsSingleRow As Boolean
    Get
      ' True for exactly one row; both 0 and 2 or more rows give False.
      Return RowCount.Equals(1)
    End Get
  End Property
  Public ReadOnly Property IsEmpty As Boolean
    Get
      Return RowCount.Equals(0)
    End Get
  End Property

#End Region

#Region "Properties - Error"

  Private ReadOnly Property EventName As String
    Get
      ' Select text wins over the error type; exceptions and DAL validation report as
      ' "<RootName>.Get", e.g. RootName "Customer" gives "Customer.Get"; all other cases report
      ' ProcName.
      If SelectCommand IsNot Nothing Then
        Return "Execute SQL Select"
      ElseIf ErrorType = Constants.Enums.ErrorType.DALError OrElse ErrorType = Constants.Enums.ErrorType.DALValidation Then
        Return $"{ RootName }.Get"
      Else
        Return ProcName
      End If
    End Get
  End Property
  Public ReadOnly Property ParameterText As String
    Get
      If SelectCommand IsNot Nothing Then
        Return SelectCommand
      Else
        ' Otherwise an EXEC statement rendered from ProcName and Parameters, used in logs and in
        ' exceptions.
        Return Helpers.ParameterHelper.ParameterText(ProcName, Parameters)
      End If
    End Get
  End Property

  Public ReadOnly Property ExtendedErrorMessage As String
    Get
      ' For example: "An error occurred while executing 'usp_X':", a blank line, then "SQL
      ' Exception: <message>".
      Return $"{ "An error occurred while" } executing '{ EventName }':{ vbNewLine }{ vbNewLine }{ ErrorTypeName }: { ErrorMessage }"
    End Get
  End Property
  ''' <summary>
  ''' customErrorPrefix replaces the default lead text; the body then names a timeout, a missing
  ''' procedure (detected from the message text, not the error number), or a general failure
  ''' followed by the raw message.
  ''' </summary>
  Public Function UserErrorMessage(Optional customErrorPrefix As String = Nothing) As String
    Dim errorPrefix As String = If(customErrorPrefix, $"{ "An error occurred while" } getting data")
    If ErrorType = Constants.Enums.ErrorType.SQLTimeout Then
      Return $"{ errorPrefix }:{ vbNewLine }{ vbNewLine }* '{ ProcName }' timed out"
    ElseIf ErrorMessage.StartsWith("Could not find stored procedure") Then
      Return $"{ errorPrefix }:{ vbNewLine }{ vbNewLine }* Stored procedure '{ ProcName }' could not be found"
    Else
      Return $"{ errorPrefix }:{ vbNewLine }{ vbNewLine }* '{ EventName }' failed to execute{ vbNewLine }{ vbNewLine }{ ErrorMessage }"
    End If
  End Function

  Public ReadOnly Property SingleRowDataErrorMessage As String
    Get
      ' Any non-zero row count falls into the "multiple records" text, so this only reads
      ' correctly when IsSingleRow is False.
      If IsEmpty Then
        Return $"A data error occurred while getting a single '{ RootDisplayName }' record:{ vbNewLine }{ vbNewLine }* { ProcName } did not return any data"
      Else
        Return $"A data error occurred while getting a single '{ RootDisplayName }' record:{ vbNewLine }{ vbNewLine }* { ProcName } returned multiple records"
      End If
    End Get
  End Property
  Public Function SingleRowUserDataErrorMessage(Optional customErrorPrefix As String = Nothing) As String
    If IsEmpty Then
      ' The prefix, followed by a blank line and a bullet, is added only when given; the empty
      ' case is worded as a record that may have been deleted.
      Return $"{ If(customErrorPrefix IsNot Nothing, $"{ customErrorPrefix }{ vbNewLine }{ vbNewLine }* ", "") }The expected '{ RootDisplayName }' record could not be found. It may have been deleted by another user."
    Else
      ' Without a custom prefix the lead text matches SingleRowDataErrorMessage.
      Dim errorPrefix As String = If(customErrorPrefix, $"A data error occurred while getting a single '{ RootDisplayName }' record")
      Return $"{ errorPrefix }:{ vbNewLine }{ vbNewLine }* { ProcName } returned multiple records"
    End If
  End Function

  Public ReadOnly Property EmptyDataErrorMessage As String
    Get
      Return $"A data error occurred while getting '{ RootDisplayName }' record(s):{ vbNewLine }{ vbNewLine }* { ProcName } did not return any data"
    End Get
  End Property
  Public Function EmptyUserDataErrorMessage(Optional customErrorPrefix As String = Nothing) As String
    Dim result As String = ""
    ' With a prefix the result gains a colon and a bullet; without one only the sentence remains,
    ' e.g. RootDisplayName "Order" gives "No 'Order' record(s) could be found".
    If customErrorPrefix IsNot Nothing Then result += $"{ customErrorPrefix }:{ vbNewLine }{ vbNewLine }* "
    result += $"No '{ RootDisplayName }' record(s) could be found"
    Return result
  End Function

#End Region

#End Region

#Region "GetSingleValue"

  ''' <summary>
  ''' Checks run in order: failed call, then (by default) exactly one row, then the field read; any
  ''' unexpected exception is wrapped together with ParameterText.
  ''' </summary>
  Public Function GetSingleValue(Of T)(fieldName As String, Optional isValidateSingleRow As Boolean = True) As T
    Try
      ' The exception is built from this item; this check and the next differ only in the first
      ' Boolean argument.
      If Me.Success = False Then Throw New ScreenDataException(Me, False, False)
      If isValidateSingleRow = True AndAlso Me.IsSingleRow = False Then Throw New ScreenDataException(Me, True, False)
      '....when retrieving an optional single row value, the 'programming error exception
      '....below may be too severe (e.g. setting selected value in an optional dropdown list)
      '....so in this instance, return the default value for the calling data type, instead of
      '....throwing a 'programming error exception'. Hopefully a user will never see this exception
      If isValidateSingleRow = False AndAlso Me.MasterData.Rows.Count = 0 Then Return Nothing
      ' Field(Of T) reads row 0 by column name; an unknown column or an incompatible type raises
      ' an exception that the general Catch wraps.
      Return Me.MasterData.Rows(0).Field(Of T)(fieldName)
    Catch ex As ScreenDataException
      '...already cooked
      Throw ex
    Catch ex As Exception
      '...programming error
      Throw New ScreenDataException($"{ "An error occurred while" } getting the value of '{ fieldName }':{ vbNewLine }{ vbNewLine }{ ex.Message }", False,
                                    False, ex, Me.ParameterText)
    End Try
  End Function

#End Region

#Region "Constructors"

  Public Sub New()
  End Sub
  ''' <summary>
  ''' No id or expiry is set here, so ExpiryDateTime keeps its default.
  ''' </summary>
  Public Sub New(data As DataTable)
    Me.MasterData = data
  End Sub
  Public Sub New(data As DataTable, id As Long, cacheExpiryMins As Integer?)
    MasterData = data
    CacheItemID = id
    ' Assigned through the property so that ExpiryDateTime is computed as well.
    Me.CacheExpiryMins = cacheExpiryMins
  End Sub

#End Region

#Region "Error Handling"

  ''' <summary>
  ''' Only the first matching source is recorded, in the order SQL exception, other exception, error
  ''' message, missing WebUID; each of these sets expiry 0 and clears the data. When none is given
  ''' the error fields stay unset. Returns Me so callers can chain it.
  ''' </summary>
  Friend Function Finalise(Optional webUserName As String = Nothing, Optional startTimer As Long? = Nothing,
                      Optional errorMessage As String = Nothing, Optional exception As Exception = Nothing, Optional sqlException As SqlException = Nothing,
                      Optional isWebUIDRequired As Boolean = False) As CacheItem
    If sqlException IsNot Nothing Then
      '...database exception
      Me.ErrorMessage = sqlException.Message
      Me.ErrorNumber = sqlException.Number
      Me.CacheExpiryMins = 0
      Me.MasterData = Nothing
      ' Error 50000 whose message starts with "*" is treated as validation raised by the
      ' procedure, -2 as a timeout, and anything else as a plain SQL exception.
      If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
        Me.ErrorType = Constants.Enums.ErrorType.SQLValidation
        Me.ErrorTypeName = "SQL Validation"
      ElseIf Me.ErrorNumber = -2 Then
        Me.ErrorType = Constants.Enums.ErrorType.SQLTimeout
        Me.ErrorTypeName = "SQL Timeout"
      Else
        Me.ErrorType = Constants.Enums.ErrorType.SQLException
        Me.ErrorTypeName = "SQL Exception"
      End If
    ElseIf exception IsNot Nothing Then
      '...DAL error
      Me.ErrorMessage = exception.Message
      Me.ErrorNumber = exception.HResult '...hopefully this is unique and can be used for easy error tracking
      Me.CacheExpiryMins = 0
      Me.MasterData = Nothing
      Me.ErrorTypeName = "DAL Error"
      Me.ErrorType = Constants.Enums.ErrorType.DALError
    ElseIf errorMessage IsNot Nothing Then
      '...code validation
      Me.ErrorMessage = errorMessage
      Me.ErrorNumber = -1
      Me.CacheExpiryMins = 0
      Me.MasterData = Nothing
      Me.ErrorTypeName = "DAL Validation"
      Me.ErrorType = Constants.Enums.ErrorType.DALValidation
    ElseIf isWebUIDRequired = True Then
      '...code validation
      Me.ErrorMessage = "Access Denied"
      Me.ErrorNumber = -1
      Me.CacheExpiryMins = 0
      Me.MasterData = Nothing
      Me.ErrorTypeName = "Missing WebUID"
      Me.ErrorType = Constants.Enums.ErrorType.MissingWebUID
    End If
    '...log the execution time
    If startTimer IsNot Nothing Then
      ' startTimer is a DateTime.Now.Ticks reading from the start of the call; 15,000,000 ticks
      ' elapsed gives 1500 ms.
      Me.ExecutionTime = CInt(TimeSpan.FromTicks(DateTime.Now.Ticks - Convert.ToInt64(startTimer)).TotalMilliseconds)
    End If
    ' Errors are logged with their type and parameters; successful procedure calls are logged as
    ' SQLPerformance observations with row count and time, except raw selects and
    ' usp_Permissions_GetDBUser_ForcedLogOut.
    If Me.ErrorNumber IsNot Nothing Then
      If ProcName = "usp_System_GetErrorType" Then
        '...don't log execution errors from the logger itself!
      Else
        GALROREN.Common.Helpers.GeneralHelpers.LogError(Me.EventName, Me.ErrorType, Nothing, Me.ErrorMessage, Nothing, exception, Me.ErrorNumber, Nothing, Me.ExecutionTime, Me.ParameterText, webUserName, Nothing, Nothing, Nothing)
      End If
    ElseIf Me.SelectCommand Is Nothing AndAlso ProcName <> "usp_Permissions_GetDBUser_ForcedLogOut" Then
      '...observation
      GALROREN.Common.Helpers.GeneralHelpers.LogError(ProcName, Constants.Enums.ErrorType.SQLPerformance, Nothing, Nothing, Nothing, Nothing, Nothing,
                                  RowCount, Me.ExecutionTime, Me.ParameterText, webUserName, Nothing, Nothing, Nothing)
    End If
    Return Me
  End Function

#End Region

End Class
End Namespace
