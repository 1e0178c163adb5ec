' Stand-in for SQL Server (part of stubs/SqlServer): the few T-SQL forms that PostgreSQL cannot parse and that
' a SQL batch of the program uses, answered the way SQL Server would before the text goes to PostgreSQL:
' - SERVERPROPERTY('name') is the server's own property: this stand-in's values ('edition' → not "SQL Azure").
' - CONVERT(type, expr) becomes CAST(expr AS type), with VARCHAR(MAX) / NVARCHAR(MAX) as text.
' - COLLATE DATABASE_DEFAULT is the database's own collation: left out.
' - CREATE / ALTER / DROP LOGIN, USER or ROLE [name] (SecurityHelper's statements) become a call of the database's
'   function sys.<verb>_<kind>('name', for_login, password, enable) (database/master.sql for logins, which live in
'   master: PostgreSQL's postgres database; database/sql for a database's users and roles).
' Everything else goes to PostgreSQL as it is.
Imports System.Text
Imports System.Text.RegularExpressions

Public Module TSql
  Private ReadOnly ServerPropertyPattern As New Regex("SERVERPROPERTY\s*\(\s*N?'(\w+)'\s*\)", RegexOptions.IgnoreCase)
  Private ReadOnly ConvertPattern As New Regex("\bCONVERT\s*\(\s*(N?VARCHAR\s*\(\s*MAX\s*\)|[A-Za-z]+(\s*\(\s*\d+(\s*,\s*\d+)?\s*\))?)\s*,", RegexOptions.IgnoreCase)
  Private ReadOnly MaxPattern As New Regex("^N?VARCHAR\s*\(\s*MAX\s*\)$", RegexOptions.IgnoreCase)
  Private ReadOnly CollatePattern As New Regex("\s+COLLATE\s+DATABASE_DEFAULT\b", RegexOptions.IgnoreCase)
  Private ReadOnly SecurityPattern As New Regex("^\s*(CREATE|ALTER|DROP)\s+(LOGIN|USER|ROLE)\s+\[((?:[^\]]|\]\])*)\](.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
  Private ReadOnly ForLoginPattern As New Regex("\bFOR\s+LOGIN\s+\[((?:[^\]]|\]\])*)\]", RegexOptions.IgnoreCase)
  Private ReadOnly PasswordPattern As New Regex("\bPASSWORD\s*=\s*N?'((?:[^']|'')*)'", RegexOptions.IgnoreCase)
  Private ReadOnly EnablePattern As New Regex("^\s*(ENABLE|DISABLE)\s*;?\s*$", RegexOptions.IgnoreCase)

  Public Function ServerProperty(name As String) As String
    Select Case name.ToLowerInvariant()
      Case "edition" : Return "'Developer Edition (64-bit)'"
      Case "productversion" : Return "'15.0.2000.5'"
      Case "productlevel" : Return "'RTM'"
      Case "engineedition" : Return "3"
      Case "machinename", "servername" : Return "'SQLSTANDIN'"
      Case Else : Return "NULL"
    End Select
  End Function

  Public Function Rewrite(sql As String) As String
    Dim security = SecurityPattern.Match(sql)
    If security.Success Then Return SecurityStatement(security)
    sql = CollatePattern.Replace(sql, "")
    If sql.IndexOf("SERVERPROPERTY", StringComparison.OrdinalIgnoreCase) >= 0 Then
      sql = ServerPropertyPattern.Replace(sql, Function(m) ServerProperty(m.Groups(1).Value))
    End If
    Do
      Dim m = ConvertPattern.Match(sql)
      If Not m.Success Then Exit Do
      ' find the CONVERT's closing parenthesis
      Dim depth = 1, i = m.Index + m.Length, inQuote = False
      While i < sql.Length
        Dim c = sql(i)
        If c = "'"c Then
          inQuote = Not inQuote
        ElseIf Not inQuote Then
          If c = "("c Then depth += 1
          If c = ")"c Then depth -= 1
          If depth = 0 Then Exit While
        End If
        i += 1
      End While
      If depth <> 0 Then Exit Do
      Dim type = m.Groups(1).Value
      If MaxPattern.IsMatch(type) Then type = "text"
      Dim expr = sql.Substring(m.Index + m.Length, i - (m.Index + m.Length))
      sql = sql.Substring(0, m.Index) & "CAST(" & expr.Trim() & " AS " & type & ")" & sql.Substring(i + 1)
    Loop
    Return sql
  End Function

  Private Function SecurityStatement(m As Match) As String
    Dim rest = m.Groups(4).Value
    Dim args As New List(Of String) From {Literal(m.Groups(3).Value.Replace("]]", "]"))}
    Dim forLogin = ForLoginPattern.Match(rest)
    If forLogin.Success Then args.Add("for_login => " & Literal(forLogin.Groups(1).Value.Replace("]]", "]")))
    Dim password = PasswordPattern.Match(rest)
    If password.Success Then args.Add("password => " & Literal(password.Groups(1).Value.Replace("''", "'")))
    Dim enable = EnablePattern.Match(rest)
    If enable.Success Then args.Add("enable => " & If(enable.Groups(1).Value.ToUpperInvariant() = "ENABLE", "true", "false"))
    Return $"SELECT sys.{m.Groups(1).Value.ToLowerInvariant()}_{m.Groups(2).Value.ToLowerInvariant()}({String.Join(", ", args)})"
  End Function

  Private Function Literal(value As String) As String
    Return "'" & value.Replace("'", "''") & "'"
  End Function
End Module
