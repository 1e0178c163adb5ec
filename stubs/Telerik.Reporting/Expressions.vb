' Stand-in for Telerik Reporting (not to be had here): evaluates the report expressions that
' RalnoRo.Reporting writes ("=Fields.X", "='Total: ' + Sum(Fields.X)", IIF, Format, Replace,
' Count, Avg, PageNumber, PageCount, NOW(), RowNumber(), comparisons, + - * / %).
Imports System.Globalization

Namespace Telerik.Reporting.Processing

    ''' <summary>What an expression sees: the current row, the rows in scope, page numbers.</summary>
    Friend Class ExpressionContext
        Public Row As DataRow
        Public Rows As IList(Of DataRow) = New List(Of DataRow)
        Public RowNumber As Integer
        Public PageNumber As Integer = 1
        Public PageCount As Integer = 1
    End Class

    Friend Class ExpressionEvaluator
        Private ReadOnly _text As String
        Private _pos As Integer
        Private ReadOnly _ctx As ExpressionContext

        Private Sub New(text As String, ctx As ExpressionContext)
            _text = text
            _ctx = ctx
        End Sub

        ''' <summary>True when value is an expression (starts with "=") rather than plain text.</summary>
        Public Shared Function IsExpression(value As String) As Boolean
            Return value IsNot Nothing AndAlso value.StartsWith("=")
        End Function

        ''' <summary>Plain text is returned as it is; "=..." is evaluated.</summary>
        Public Shared Function Resolve(value As String, ctx As ExpressionContext) As Object
            ' Any text that does not start with "=" comes back unchanged, so "=" followed by
            ' nothing still reaches Evaluate with empty text.
            If Not IsExpression(value) Then Return value
            Return Evaluate(value.Substring(1), ctx)
        End Function

        Public Shared Function Evaluate(expression As String, ctx As ExpressionContext) As Object
            Dim e As New ExpressionEvaluator(expression, ctx)
            Dim result = e.ParseComparison()
            e.SkipSpace()
            If e._pos < e._text.Length Then Throw New FormatException("Unexpected text in expression: " & expression)
            Return result
        End Function

        Private Sub SkipSpace()
            While _pos < _text.Length AndAlso Char.IsWhiteSpace(_text(_pos))
                _pos += 1
            End While
        End Sub

        Private Function Peek(s As String) As Boolean
            SkipSpace()
            Return String.Compare(_text, _pos, s, 0, s.Length, StringComparison.OrdinalIgnoreCase) = 0
        End Function

        Private Function Accept(s As String) As Boolean
            If Peek(s) Then
                _pos += s.Length
                Return True
            End If
            Return False
        End Function

        Private Sub Expect(s As String)
            If Not Accept(s) Then Throw New FormatException($"'{s}' expected in expression: {_text}")
        End Sub

        ''' <summary>
        ''' No And or Or operator is parsed here, so such text ends in the "Unexpected text" error,
        ''' unlike Telerik, whose expressions combine conditions with And and Or; only comparisons,
        ''' Is and Not are handled.
        ''' </summary>
        Private Function ParseComparison() As Object
            Dim left = ParseAdditive()
            Do
                Dim op As String = Nothing
                For Each candidate In {"<>", "<=", ">=", "=", "<", ">"}
                    If Accept(candidate) Then op = candidate : Exit For
                Next
                If op Is Nothing AndAlso Peek("Is ") Then
                    _pos += 3
                    Dim right = ParseAdditive()
                    left = (left Is right) OrElse (left IsNot Nothing AndAlso left.Equals(right))
                    Continue Do
                End If
                If op Is Nothing Then Return left
                left = Compare(left, ParseAdditive(), op)
            Loop
        End Function

        Friend Shared Function Compare(left As Object, right As Object, op As String) As Boolean
            Dim c As Integer
            If IsNothingValue(left) OrElse IsNothingValue(right) Then
                Dim same = IsNothingValue(left) = IsNothingValue(right)
                Return If(op = "=", same, If(op = "<>", Not same, False))
            End If
            Dim l As Double, r As Double
            If TypeOf left Is Boolean OrElse TypeOf right Is Boolean Then
                c = If(ToBool(left) = ToBool(right), 0, 1)
            ElseIf Double.TryParse(Convert.ToString(left, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, l) AndAlso
                   Double.TryParse(Convert.ToString(right, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, r) Then
                c = l.CompareTo(r)
            ElseIf TypeOf left Is DateTime AndAlso TypeOf right Is DateTime Then
                c = CDate(left).CompareTo(CDate(right))
            Else
                c = String.Compare(Convert.ToString(left, CultureInfo.InvariantCulture), Convert.ToString(right, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
            End If
            Select Case op
                Case "=" : Return c = 0
                Case "<>" : Return c <> 0
                Case "<" : Return c < 0
                Case ">" : Return c > 0
                Case "<=" : Return c <= 0
                Case Else : Return c >= 0
            End Select
        End Function

        Private Function ParseAdditive() As Object
            Dim left = ParseMultiplicative()
            Do
                If Accept("+") Then
                    Dim right = ParseMultiplicative()
                    If TypeOf left Is String OrElse TypeOf right Is String OrElse IsNothingValue(left) OrElse IsNothingValue(right) Then
                        left = ToText(left) & ToText(right)
                    Else
                        left = ToNumber(left) + ToNumber(right)
                    End If
                ElseIf Accept("-") Then
                    left = ToNumber(left) - ToNumber(ParseMultiplicative())
                Else
                    Return left
                End If
            Loop
        End Function

        Private Function ParseMultiplicative() As Object
            Dim left = ParseUnary()
            Do
                If Accept("*") Then
                    left = ToNumber(left) * ToNumber(ParseUnary())
                ElseIf Accept("/") Then
                    left = ToNumber(left) / ToNumber(ParseUnary())
                ElseIf Accept("%") Then
                    left = ToNumber(left) Mod ToNumber(ParseUnary())
                Else
                    Return left
                End If
            Loop
        End Function

        Private Function ParseUnary() As Object
            If Accept("-") Then Return -ToNumber(ParseUnary())
            If Accept("Not ") Then Return Not ToBool(ParseUnary())
            Return ParsePostfix(ParsePrimary())
        End Function

        ''' <summary>Method calls on a value: .ToString('format') and .GetType().</summary>
        Private Function ParsePostfix(value As Object) As Object
            While Accept(".")
                Dim name = ReadIdentifier()
                Dim args = If(Peek("("), ReadArguments(), New List(Of Object))
                Select Case name.ToLowerInvariant()
                    Case "tostring"
                        value = If(args.Count > 0 AndAlso TypeOf value Is IFormattable, CType(value, IFormattable).ToString(ToText(args(0)), CultureInfo.CurrentCulture), ToText(value))
                    Case "gettype"
                        value = If(value Is Nothing, GetType(DBNull), value.GetType())
                    Case Else
                        Throw New FormatException("Unknown method " & name)
                End Select
            End While
            Return value
        End Function

        Private Function ReadIdentifier() As String
            SkipSpace()
            Dim start = _pos
            While _pos < _text.Length AndAlso (Char.IsLetterOrDigit(_text(_pos)) OrElse _text(_pos) = "_"c)
                _pos += 1
            End While
            If start = _pos Then Throw New FormatException("Name expected in expression: " & _text)
            Return _text.Substring(start, _pos - start)
        End Function

        Private Function ReadArguments() As List(Of Object)
            Dim args As New List(Of Object)
            Expect("(")
            If Accept(")") Then Return args
            Do
                args.Add(ParseComparison())
            Loop While Accept(",")
            Expect(")")
            Return args
        End Function

        ''' <summary>The raw text of each argument, for aggregates evaluated once per row.</summary>
        Private Function ReadRawArguments() As List(Of String)
            Dim args As New List(Of String)
            Expect("(")
            Dim depth = 0, start = _pos
            Dim quote As Char = Nothing
            While _pos < _text.Length
                Dim ch = _text(_pos)
                If quote <> Nothing Then
                    If ch = quote Then quote = Nothing
                ElseIf ch = "'"c OrElse ch = """"c Then
                    quote = ch
                ElseIf ch = "("c Then
                    depth += 1
                ElseIf ch = ")"c AndAlso depth = 0 Then
                    args.Add(_text.Substring(start, _pos - start))
                    _pos += 1
                    Return args
                ElseIf ch = ")"c Then
                    depth -= 1
                ElseIf ch = ","c AndAlso depth = 0 Then
                    args.Add(_text.Substring(start, _pos - start))
                    start = _pos + 1
                End If
                _pos += 1
            End While
            Throw New FormatException("')' expected in expression: " & _text)
        End Function

        Private Function ParsePrimary() As Object
            SkipSpace()
            If _pos >= _text.Length Then Throw New FormatException("Value expected in expression: " & _text)
            Dim ch = _text(_pos)
            If ch = "("c Then
                _pos += 1
                Dim v = ParseComparison()
                Expect(")")
                Return v
            End If
            If ch = "'"c OrElse ch = """"c Then Return ReadString(ch)
            If Char.IsDigit(ch) Then
                Dim start = _pos
                While _pos < _text.Length AndAlso (Char.IsDigit(_text(_pos)) OrElse _text(_pos) = "."c)
                    _pos += 1
                End While
                Return Decimal.Parse(_text.Substring(start, _pos - start), CultureInfo.InvariantCulture)
            End If

            Dim name = ReadIdentifier()
            Select Case name.ToLowerInvariant()
                Case "true" : Return True
                Case "false" : Return False
                Case "null", "nothing" : Return Nothing
                ' PageNumber and PageCount are given everywhere in this stub, with 1 as the
                ' default outside a laid-out page, while Telerik allows them only in page header
                ' and footer sections.
                Case "pagenumber" : Return _ctx.PageNumber
                Case "pagecount" : Return _ctx.PageCount
                Case "fields"
                    Expect(".")
                    Return FieldValue(_ctx.Row, ReadIdentifier())
                Case "sum", "avg", "count", "min", "max"
                    Return Aggregate(name.ToLowerInvariant(), ReadRawArguments()(0))
            End Select

            If Not Peek("(") Then
                ' A bare name is a field (chart expressions write "=Name").
                Return FieldValue(_ctx.Row, name)
            End If

            If name.Equals("GetType", StringComparison.OrdinalIgnoreCase) Then
                Dim typeName = ReadRawArguments()(0).Trim()
                Return If(typeName.Equals("DBNull", StringComparison.OrdinalIgnoreCase), GetType(DBNull), Type.GetType("System." & typeName, False, True))
            End If

            Dim args = ReadArguments()
            Select Case name.ToLowerInvariant()
                Case "iif"
                    Return If(ToBool(args(0)), args(1), args(2))
                Case "format"
                    Return String.Format(CultureInfo.CurrentCulture, ToText(args(0)), args.Skip(1).Select(Function(a) If(IsNothingValue(a), Nothing, a)).ToArray())
                Case "replace"
                    Dim s = ToText(args(0))
                    Dim find = ToText(args(1))
                    Return If(find = "", s, s.Replace(find, ToText(args(2))))
                Case "now"
                    Return DateTime.Now
                Case "rownumber"
                    Return _ctx.RowNumber
                Case "cstr"
                    Return ToText(args(0))
                ' Only the functions listed above are known; any other call, such as Telerik's
                ' IsNull or Len, throws "Unknown function" here.
                Case Else
                    Throw New FormatException("Unknown function " & name)
            End Select
        End Function

        Private Function ReadString(quote As Char) As String
            _pos += 1
            Dim sb As New Text.StringBuilder
            While _pos < _text.Length
                Dim ch = _text(_pos)
                If ch = quote Then
                    If _pos + 1 < _text.Length AndAlso _text(_pos + 1) = quote Then
                        sb.Append(quote)
                        _pos += 2
                        Continue While
                    End If
                    _pos += 1
                    Return sb.ToString()
                End If
                sb.Append(ch)
                _pos += 1
            End While
            Throw New FormatException("Unclosed text in expression: " & _text)
        End Function

        Private Function Aggregate(kind As String, argument As String) As Object
            Dim values As New List(Of Object)
            Dim rowCtx As New ExpressionContext With {.Rows = _ctx.Rows, .PageNumber = _ctx.PageNumber, .PageCount = _ctx.PageCount}
            For i = 0 To _ctx.Rows.Count - 1
                rowCtx.Row = _ctx.Rows(i)
                rowCtx.RowNumber = i + 1
                values.Add(Evaluate(argument, rowCtx))
            Next
            Dim present = values.Where(Function(v) Not IsNothingValue(v)).ToList()
            Select Case kind
                Case "count" : Return present.Count
                Case "sum" : Return present.Sum(Function(v) ToNumber(v))
                Case "avg" : Return If(present.Count = 0, CType(Nothing, Object), present.Average(Function(v) ToNumber(v)))
                Case "min" : Return If(present.Count = 0, Nothing, present.Min(Function(v) ToNumber(v)))
                Case Else : Return If(present.Count = 0, Nothing, present.Max(Function(v) ToNumber(v)))
            End Select
        End Function

        Friend Shared Function FieldValue(row As DataRow, field As String) As Object
            ' A field that the row's table does not have, or a missing row, gives Nothing in this
            ' stub, where Telerik reports an error for a field not in the current data context.
            If row Is Nothing OrElse Not row.Table.Columns.Contains(field) Then Return Nothing
            Dim v = row(field)
            Return If(v Is DBNull.Value, Nothing, v)
        End Function

        Friend Shared Function IsNothingValue(v As Object) As Boolean
            Return v Is Nothing OrElse v Is DBNull.Value
        End Function

        Friend Shared Function ToText(v As Object) As String
            If IsNothingValue(v) Then Return ""
            Return Convert.ToString(v, CultureInfo.CurrentCulture)
        End Function

        Friend Shared Function ToNumber(v As Object) As Decimal
            If IsNothingValue(v) Then Return 0D
            If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
            If TypeOf v Is TimeSpan Then Return CDec(CType(v, TimeSpan).TotalHours)
            Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ToBool(v As Object) As Boolean
            If IsNothingValue(v) Then Return False
            If TypeOf v Is Boolean Then Return CBool(v)
            If TypeOf v Is String Then Return String.Equals(CStr(v), "true", StringComparison.OrdinalIgnoreCase)
            Return ToNumber(v) <> 0
        End Function
    End Class

End Namespace
