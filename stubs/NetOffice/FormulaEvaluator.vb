' Part of the stand-in for NetOffice and Excel: Excel's formula calculation, which ClosedXML's
' evaluator gets wrong for the array forms this program writes (MATCH(0,INDEX(LEN(TRIM(r)),,),0),
' SUMPRODUCT((MOD(COLUMN(r),3)=0)*(r)), INDEX(...):INDEX(...) ranges).
' A tokenizer, a recursive-descent parser and an evaluator with Excel's array semantics, covering
' only the functions the program and its workbook write. Formula cells are never read through
' ClosedXML's Value (that would start ClosedXML's own calc engine).
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace NetOffice.ExcelApi

    ''' <summary>An Excel error value; Code is the CVErr code.</summary>
    Public Class FormulaError
        Public ReadOnly Property Code As Integer

        Public Sub New(errCode As Integer)
            Code = errCode
        End Sub

        Friend Shared ReadOnly Null As New FormulaError(-2146826288), Div0 As New FormulaError(-2146826281),
            Value As New FormulaError(-2146826273), Ref As New FormulaError(-2146826265),
            Name As New FormulaError(-2146826259), Num As New FormulaError(-2146826252), NA As New FormulaError(-2146826246)

        Private Shared ReadOnly Texts As String() = {"#NULL!", "#DIV/0!", "#VALUE!", "#REF!", "#NAME?", "#NUM!", "#N/A"}
        Private Shared ReadOnly Codes As Integer() = {-2146826288, -2146826281, -2146826273, -2146826265, -2146826259, -2146826252, -2146826246}

        Friend Shared Function FromText(text As String) As FormulaError
            Return New FormulaError(Codes(Array.IndexOf(Texts, text.ToUpperInvariant())))
        End Function
    End Class

    ''' <summary>Computes formula cells as Excel does.</summary>
    Public Class FormulaEvaluator
        Private Const MaxRow As Integer = 1048576, MaxCol As Integer = 16384
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private Shared ReadOnly Parsed As New Dictionary(Of String, Node)
        Private Shared ReadOnly Busy As New Object()

        ' State of one top-level call: memoised cell values, used areas, the cell being computed
        Private ReadOnly wb As IXLWorkbook
        Private ReadOnly memo As New Dictionary(Of String, Object)
        Private ReadOnly used As New Dictionary(Of String, Integer())
        Private curSh As IXLWorksheet
        Private curRow, curCol As Integer

        ''' <summary>Computed value of the formula cell (row, col) of sheet: Nothing for empty, Double, String, Boolean, or a FormulaError.</summary>
        Friend Shared Function CellValue(sheet As IXLWorksheet, row As Integer, col As Integer) As Object
            Return New FormulaEvaluator(sheet.Workbook).Value(sheet, row, col)
        End Function

        Private Sub New(book As IXLWorkbook)
            wb = book
        End Sub

        ' A lazy reference to a rectangle of cells
        Private Class Ref
            Public Sh As IXLWorksheet, R1, C1, R2, C2 As Integer
            Public Sub New(s As IXLWorksheet, ra As Integer, ca As Integer, rb As Integer, cb As Integer)
                Sh = s : R1 = ra : C1 = ca : R2 = rb : C2 = cb
            End Sub
        End Class

        ' Token and syntax-tree node. Kind: L literal, R reference, F function, M missing argument,
        ' U unary, B binary, O operator token
        Private Class Node
            Public Kind As Char, Op As String, Val As Object, R1, C1, R2, C2 As Integer
            Public Kids As New List(Of Node)
        End Class

        '------------------------------------------------------------------ cells

        ' Value of any cell: constants from ClosedXML, formulas computed here (memoised, cycle-guarded)
        Private Function Value(sh As IXLWorksheet, r As Integer, c As Integer) As Object
            Dim cell = sh.Cell(r, c)
            If Not cell.HasFormula Then Return Constant(cell.Value)
            Dim key = sh.Name & "!" & r & "," & c
            Dim v As Object = Nothing
            ' A cell that depends on itself gives #VALUE! here, where Excel warns of a circular
            ' reference and leaves 0 rather than an error value.
            If memo.TryGetValue(key, v) Then Return If(v Is Busy, FormulaError.Value, v)
            memo(key) = Busy
            Dim saveSh = curSh, saveRow = curRow, saveCol = curCol
            curSh = sh : curRow = r : curCol = c
            Try
                Dim f = cell.FormulaA1
                If f.StartsWith("=") Then f = f.Substring(1)
                v = Scalar(Eval(Parse(f)))
                If v Is Nothing Then v = 0.0
                If TypeOf v Is Double Then v = R15(CDbl(v))
            Catch ex As FormatException
                v = FormulaError.Name
            Finally
                curSh = saveSh : curRow = saveRow : curCol = saveCol
            End Try
            memo(key) = v
            Return v
        End Function

        Private Shared Function Constant(v As XLCellValue) As Object
            Select Case v.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Boolean : Return v.GetBoolean()
                Case XLDataType.Number : Return v.GetNumber()
                Case XLDataType.Text : Return v.GetText()
                Case XLDataType.Error
                    Select Case v.GetError()
                        Case XLError.NullValue : Return FormulaError.Null
                        Case XLError.DivisionByZero : Return FormulaError.Div0
                        Case XLError.CellReference : Return FormulaError.Ref
                        Case XLError.NameNotRecognized : Return FormulaError.Name
                        Case XLError.NumberInvalid : Return FormulaError.Num
                        Case XLError.NoValueAvailable : Return FormulaError.NA
                        Case Else : Return FormulaError.Value
                    End Select
                Case Else : Return v.GetUnifiedNumber()  ' DateTime, TimeSpan -> serial number
            End Select
        End Function

        ' Whole rows/columns are clipped to the sheet's used area
        Private Function Clip(rf As Ref) As Ref
            If rf.R2 < MaxRow AndAlso rf.C2 < MaxCol Then Return rf
            Dim u As Integer() = Nothing
            If Not used.TryGetValue(rf.Sh.Name, u) Then
                Dim lr = rf.Sh.LastRowUsed(), lc = rf.Sh.LastColumnUsed()
                u = {If(lr Is Nothing, 0, lr.RowNumber()), If(lc Is Nothing, 0, lc.ColumnNumber())}
                used(rf.Sh.Name) = u
            End If
            Return New Ref(rf.Sh, rf.R1, rf.C1, If(rf.R2 = MaxRow, Math.Max(rf.R1 - 1, u(0)), rf.R2),
                           If(rf.C2 = MaxCol, Math.Max(rf.C1 - 1, u(1)), rf.C2))
        End Function

        ' References become their values (a single cell) or a 0-based 2-D array; other values pass
        Private Function Vals(v As Object) As Object
            Dim rf = TryCast(v, Ref)
            If rf Is Nothing Then Return v
            If rf.R1 = rf.R2 AndAlso rf.C1 = rf.C2 Then Return Value(rf.Sh, rf.R1, rf.C1)
            rf = Clip(rf)
            Dim a(rf.R2 - rf.R1, rf.C2 - rf.C1) As Object
            For r = rf.R1 To rf.R2
                For c = rf.C1 To rf.C2
                    a(r - rf.R1, c - rf.C1) = Value(rf.Sh, r, c)
                Next
            Next
            Return a
        End Function

        ' One value: the first element of a range or array
        Private Function Scalar(v As Object) As Object
            Dim rf = TryCast(v, Ref)
            If rf IsNot Nothing Then Return Value(rf.Sh, rf.R1, rf.C1)
            Dim a = TryCast(v, Object(,))
            If a Is Nothing Then Return v
            Return If(a.Length = 0, Nothing, a(0, 0))
        End Function

        Private Function FindSheet(name As String) As IXLWorksheet
            For Each ws In wb.Worksheets
                If String.Equals(ws.Name, name, StringComparison.OrdinalIgnoreCase) Then Return ws
            Next
            Return Nothing
        End Function

        '------------------------------------------------------------------ tokenizer and parser

        Private Shared ReadOnly RxStr As New Regex("\G""((?:[^""]|"""")*)""")
        Private Shared ReadOnly RxQSheet As New Regex("\G'((?:[^']|'')+)'!")
        Private Shared ReadOnly RxSheet As New Regex("\G([^\s'""!()+\-*/^&=<>,:;{}#$%]+)!")
        Private Shared ReadOnly RxErr As New Regex("\G#(NULL!|DIV/0!|VALUE!|REF!|NAME\?|NUM!|N/A)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly RxCell As New Regex("\G\$?([A-Za-z]{1,3})\$?(\d+)(?::\$?([A-Za-z]{1,3})\$?(\d+))?(?![\w(!.])")
        Private Shared ReadOnly RxCols As New Regex("\G\$?([A-Za-z]{1,3}):\$?([A-Za-z]{1,3})(?![\w(!.])")
        Private Shared ReadOnly RxRows As New Regex("\G\$?(\d+):\$?(\d+)(?![\w(!.])")
        Private Shared ReadOnly RxNum As New Regex("\G(\d+\.?\d*|\.\d+)([eE][+-]?\d+)?")
        Private Shared ReadOnly RxName As New Regex("\G[A-Za-z_][\w.]*")
        Private Shared ReadOnly Levels As String()() = {
            New String() {"=", "<>", "<", ">", "<=", ">="}, New String() {"&"}, New String() {"+", "-"},
            New String() {"*", "/"}, New String() {"^"}}

        Private Shared Function ColNum(letters As String) As Integer
            Dim n = 0
            For Each ch In letters.ToUpperInvariant()
                n = n * 26 + AscW(ch) - 64
            Next
            Return n
        End Function

        Private Shared Function Tokenize(f As String) As List(Of Node)
            Dim toks As New List(Of Node), i = 0
            While i < f.Length
                ' Whitespace is dropped, so Excel's space intersection operator leaves two
                ' references side by side. Parse then throws and the cell comes out #NAME?, where
                ' Excel would intersect them.
                If Char.IsWhiteSpace(f(i)) Then i += 1 : Continue While
                Dim m = RxStr.Match(f, i)
                If m.Success Then
                    toks.Add(New Node With {.Kind = "L"c, .Val = m.Groups(1).Value.Replace("""""", """")})
                    i += m.Length : Continue While
                End If
                ' sheet prefix ('[Book]Sheet'!, Sheet!, 月別収支集計!); the book part is ignored
                Dim sheet As String = Nothing
                m = RxQSheet.Match(f, i)
                If m.Success Then
                    sheet = m.Groups(1).Value.Replace("''", "'")
                Else
                    m = RxSheet.Match(f, i)
                    If m.Success Then sheet = m.Groups(1).Value
                End If
                If sheet IsNot Nothing Then
                    ' The workbook part of an external reference is dropped and the same-named
                    ' sheet of this book is read, where Excel would read the other workbook.
                    sheet = sheet.Substring(sheet.LastIndexOf("]"c) + 1)
                    i += m.Length
                End If
                Dim t As New Node With {.Kind = "R"c, .Op = sheet}
                m = RxErr.Match(f, i)
                If m.Success Then
                    t = New Node With {.Kind = "L"c, .Val = FormulaError.FromText(m.Value)}
                ElseIf RxCell.Match(f, i).Success Then
                    m = RxCell.Match(f, i)
                    t.C1 = ColNum(m.Groups(1).Value) : t.R1 = CInt(m.Groups(2).Value)
                    t.C2 = If(m.Groups(3).Success, ColNum(m.Groups(3).Value), t.C1)
                    t.R2 = If(m.Groups(4).Success, CInt(m.Groups(4).Value), t.R1)
                ElseIf RxCols.Match(f, i).Success Then
                    m = RxCols.Match(f, i)
                    t.R1 = 1 : t.R2 = MaxRow : t.C1 = ColNum(m.Groups(1).Value) : t.C2 = ColNum(m.Groups(2).Value)
                ElseIf RxRows.Match(f, i).Success Then
                    m = RxRows.Match(f, i)
                    t.C1 = 1 : t.C2 = MaxCol : t.R1 = CInt(m.Groups(1).Value) : t.R2 = CInt(m.Groups(2).Value)
                ElseIf sheet IsNot Nothing Then
                    Throw New FormatException("reference expected after " & sheet)
                ElseIf RxNum.Match(f, i).Success Then
                    m = RxNum.Match(f, i)
                    t = New Node With {.Kind = "L"c, .Val = Double.Parse(m.Value, Inv)}
                ElseIf RxName.Match(f, i).Success Then
                    m = RxName.Match(f, i)
                    Dim name = m.Value.ToUpperInvariant()
                    If name.StartsWith("_XLFN.") Then name = name.Substring(6)
                    Dim j = i + m.Length
                    While j < f.Length AndAlso Char.IsWhiteSpace(f(j)) : j += 1 : End While
                    If j < f.Length AndAlso f(j) = "("c Then
                        t = New Node With {.Kind = "F"c, .Op = name}
                        i = j + 1 : toks.Add(t) : Continue While
                    End If
                    ' A bare name other than TRUE or FALSE gives #NAME?, so defined names are
                    ' never resolved, unlike Excel.
                    t = New Node With {.Kind = "L"c, .Val = If(name = "TRUE", True, If(name = "FALSE", CObj(False), FormulaError.Name))}
                Else
                    Dim op = If(i + 1 < f.Length, f.Substring(i, 2), "")
                    If op <> "<>" AndAlso op <> "<=" AndAlso op <> ">=" Then op = f(i)
                    ' Braces, %, ; and other characters throw, so formulas with array constants or
                    ' the percent operator come out #NAME?, though Excel accepts them.
                    If "+-*/^&=<>(),:".IndexOf(op(0)) < 0 Then Throw New FormatException("unexpected " & op)
                    t = New Node With {.Kind = "O"c, .Op = op}
                    i += op.Length : toks.Add(t) : Continue While
                End If
                i += m.Length
                toks.Add(t)
            End While
            Return toks
        End Function

        Private Shared Function Parse(f As String) As Node
            Dim n As Node = Nothing
            If Parsed.TryGetValue(f, n) Then Return n
            Dim p As New Parser With {.Toks = Tokenize(f)}
            n = p.Expr(0)
            If p.Pos < p.Toks.Count Then Throw New FormatException("unexpected " & p.Toks(p.Pos).Op)
            Parsed(f) = n
            Return n
        End Function

        Private Class Parser
            Public Toks As List(Of Node), Pos As Integer

            Private Function IsOp(ParamArray ops As String()) As Boolean
                Return Pos < Toks.Count AndAlso Toks(Pos).Kind = "O"c AndAlso Array.IndexOf(ops, Toks(Pos).Op) >= 0
            End Function

            Private Sub Take(op As String)
                If Not IsOp(op) Then Throw New FormatException(op & " expected")
                Pos += 1
            End Sub

            ' Binary levels, lowest first: comparisons, &, + -, * /, ^
            Public Function Expr(level As Integer) As Node
                If level = Levels.Length Then Return Unary()
                Dim l = Expr(level + 1)
                While IsOp(Levels(level))
                    Dim n As New Node With {.Kind = "B"c, .Op = Toks(Pos).Op}
                    Pos += 1
                    n.Kids.Add(l) : n.Kids.Add(Expr(level + 1))
                    l = n
                End While
                Return l
            End Function

            Private Function Unary() As Node
                If IsOp("-", "+") Then
                    Dim n As New Node With {.Kind = "U"c, .Op = Toks(Pos).Op}
                    Pos += 1
                    n.Kids.Add(Unary())
                    Return n
                End If
                Dim l = Primary()
                While IsOp(":")
                    Pos += 1
                    Dim n As New Node With {.Kind = "B"c, .Op = ":"}
                    n.Kids.Add(l) : n.Kids.Add(Primary())
                    l = n
                End While
                Return l
            End Function

            Private Function Primary() As Node
                If Pos >= Toks.Count Then Throw New FormatException("unexpected end")
                Dim t = Toks(Pos)
                Pos += 1
                Select Case t.Kind
                    Case "L"c, "R"c : Return t
                    Case "F"c
                        Dim n As New Node With {.Kind = "F"c, .Op = t.Op}
                        If IsOp(")") Then Pos += 1 : Return n
                        Do
                            n.Kids.Add(If(IsOp(",", ")"), New Node With {.Kind = "M"c}, Expr(0)))
                            If IsOp(")") Then Pos += 1 : Return n
                            Take(",")
                        Loop
                End Select
                If t.Op <> "(" Then Throw New FormatException("unexpected " & t.Op)
                Dim e = Expr(0)
                Take(")")
                Return e
            End Function
        End Class

        '------------------------------------------------------------------ evaluation

        Private Function Eval(n As Node) As Object
            Select Case n.Kind
                Case "L"c : Return n.Val
                Case "M"c : Return Nothing
                Case "R"c
                    Dim sh = If(n.Op Is Nothing, curSh, FindSheet(n.Op))
                    If sh Is Nothing Then Return FormulaError.Ref
                    Return New Ref(sh, Math.Min(n.R1, n.R2), Math.Min(n.C1, n.C2), Math.Max(n.R1, n.R2), Math.Max(n.C1, n.C2))
                Case "U"c
                    Dim v = Eval(n.Kids(0))
                    If n.Op = "+" Then Return v
                    Return Map1(v, Function(x) Arith("-", 0.0, x))
                Case "B"c
                    Dim l = Eval(n.Kids(0)), r = Eval(n.Kids(1)), op = n.Op
                    Select Case op
                        Case ":" : Return Area(l, r)
                        Case "&" : Return Map2(l, r, Function(x, y) Concat(x, y))
                        Case "=", "<>", "<", ">", "<=", ">=" : Return Map2(l, r, Function(x, y) Compare(op, x, y))
                        Case Else : Return Map2(l, r, Function(x, y) Arith(op, x, y))
                    End Select
                Case Else : Return Call1(n.Op, n.Kids)
            End Select
        End Function

        ' The range operator: the smallest area holding both references
        Private Shared Function Area(l As Object, r As Object) As Object
            If TypeOf l Is FormulaError Then Return l
            If TypeOf r Is FormulaError Then Return r
            Dim a = TryCast(l, Ref), b = TryCast(r, Ref)
            If a Is Nothing OrElse b Is Nothing OrElse a.Sh.Name <> b.Sh.Name Then Return FormulaError.Value
            Return New Ref(a.Sh, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
        End Function

        Private Function Map1(v As Object, f As Func(Of Object, Object)) As Object
            v = Vals(v)
            Dim a = TryCast(v, Object(,))
            If a Is Nothing Then Return f(v)
            Dim res(a.GetLength(0) - 1, a.GetLength(1) - 1) As Object
            For i = 0 To a.GetLength(0) - 1
                For j = 0 To a.GetLength(1) - 1
                    res(i, j) = f(a(i, j))
                Next
            Next
            Return res
        End Function

        ' Element-wise with Excel's broadcasting: a single row/column stretches, missing positions are #N/A
        Private Function Map2(x As Object, y As Object, f As Func(Of Object, Object, Object)) As Object
            x = Vals(x) : y = Vals(y)
            Dim ax = TryCast(x, Object(,)), ay = TryCast(y, Object(,))
            If ax Is Nothing AndAlso ay Is Nothing Then Return f(x, y)
            If ax Is Nothing Then ax = New Object(,) {{x}}
            If ay Is Nothing Then ay = New Object(,) {{y}}
            Dim nr = Math.Max(ax.GetLength(0), ay.GetLength(0)), nc = Math.Max(ax.GetLength(1), ay.GetLength(1))
            Dim res(nr - 1, nc - 1) As Object
            For i = 0 To nr - 1
                For j = 0 To nc - 1
                    res(i, j) = f(Elem(ax, i, j), Elem(ay, i, j))
                Next
            Next
            Return res
        End Function

        Private Shared Function Elem(a As Object(,), i As Integer, j As Integer) As Object
            If a.GetLength(0) = 1 Then i = 0
            If a.GetLength(1) = 1 Then j = 0
            If i >= a.GetLength(0) OrElse j >= a.GetLength(1) Then Return FormulaError.NA
            Return a(i, j)
        End Function

        '------------------------------------------------------------------ scalar operations

        ' Number for arithmetic: empty 0, TRUE 1, numeric text parsed, else #VALUE!
        Private Shared Function Num(x As Object) As Object
            If x Is Nothing Then Return 0.0
            If TypeOf x Is Double OrElse TypeOf x Is FormulaError Then Return x
            If TypeOf x Is Boolean Then Return If(CBool(x), 1.0, 0.0)
            Dim d As Double
            ' Only plain numeric text converts, so text such as "50%" or a date string gives
            ' #VALUE!, where Excel turns it into a number.
            If Double.TryParse(CStr(x), NumberStyles.Float Or NumberStyles.AllowThousands, Inv, d) Then Return d
            Return FormulaError.Value
        End Function

        ' Text for & and text functions: empty "", numbers in General format
        Private Shared Function Txt(x As Object) As Object
            If x Is Nothing Then Return ""
            If TypeOf x Is Double Then Return R15(CDbl(x)).ToString("G15", Inv)
            If TypeOf x Is Boolean Then Return If(CBool(x), "TRUE", "FALSE")
            Return x
        End Function

        ' Rounds to Excel's 15 significant digits so whole numbers come back exact
        Private Shared Function R15(d As Double) As Double
            If d = 0 OrElse Double.IsNaN(d) OrElse Double.IsInfinity(d) Then Return If(d = 0, 0.0, d)
            Return Double.Parse(d.ToString("G15", Inv), Inv)
        End Function

        Private Shared Function Arith(op As String, x As Object, y As Object) As Object
            Dim a = Num(x)
            If TypeOf a Is FormulaError Then Return a
            Dim b = Num(y)
            If TypeOf b Is FormulaError Then Return b
            Dim p = CDbl(a), q = CDbl(b), r As Double
            Select Case op
                Case "+" : r = p + q
                Case "-" : r = p - q
                Case "*" : r = p * q
                Case "/"
                    If q = 0 Then Return FormulaError.Div0
                    r = p / q
                ' Math.Pow(0, 0) is 1, so 0^0 gives 1 here, while Excel gives #NUM!.
                Case Else : r = Math.Pow(p, q)
            End Select
            If Double.IsNaN(r) OrElse Double.IsInfinity(r) Then Return FormulaError.Num
            Return r
        End Function

        Private Shared Function Concat(x As Object, y As Object) As Object
            Dim a = Txt(x)
            If TypeOf a Is FormulaError Then Return a
            Dim b = Txt(y)
            If TypeOf b Is FormulaError Then Return b
            Return CStr(a) & CStr(b)
        End Function

        Private Shared Function Rank(x As Object) As Integer
            Return If(TypeOf x Is Double, 0, If(TypeOf x Is String, 1, 2))
        End Function

        ' Excel ordering: empty takes the other side's type; numbers < text < logicals; text ignores case
        Private Shared Function Order(x As Object, y As Object) As Integer
            If x Is Nothing AndAlso y Is Nothing Then Return 0
            If x Is Nothing Then x = If(TypeOf y Is Double, 0.0, If(TypeOf y Is String, "", CObj(False)))
            If y Is Nothing Then y = If(TypeOf x Is Double, 0.0, If(TypeOf x Is String, "", CObj(False)))
            If Rank(x) <> Rank(y) Then Return Rank(x).CompareTo(Rank(y))
            Select Case Rank(x)
                Case 0 : Return CDbl(x).CompareTo(CDbl(y))
                Case 1 : Return Math.Sign(String.Compare(CStr(x), CStr(y), StringComparison.OrdinalIgnoreCase))
                Case Else : Return CBool(x).CompareTo(CBool(y))
            End Select
        End Function

        Private Shared Function Compare(op As String, x As Object, y As Object) As Object
            If TypeOf x Is FormulaError Then Return x
            If TypeOf y Is FormulaError Then Return y
            Dim c = Order(x, y)
            Select Case op
                Case "=" : Return c = 0
                Case "<>" : Return c <> 0
                Case "<" : Return c < 0
                Case ">" : Return c > 0
                Case "<=" : Return c <= 0
                Case Else : Return c >= 0
            End Select
        End Function

        '------------------------------------------------------------------ functions

        Private Function Call1(name As String, a As List(Of Node)) As Object
            Select Case name
                Case "IF"
                    ' An array condition is cut to its first element, where Excel evaluates IF
                    ' element by element in array formulas.
                    Dim c = Scalar(Eval(a(0)))
                    If TypeOf c Is FormulaError Then Return c
                    If TypeOf c Is String Then
                        If String.Equals(CStr(c), "TRUE", StringComparison.OrdinalIgnoreCase) Then
                            c = True
                        ElseIf String.Equals(CStr(c), "FALSE", StringComparison.OrdinalIgnoreCase) Then
                            c = False
                        Else
                            Return FormulaError.Value
                        End If
                    End If
                    Dim k = If(c IsNot Nothing AndAlso CDbl(Num(c)) <> 0, 1, 2)
                    If a.Count <= k Then Return False
                    Return If(a(k).Kind = "M"c, 0.0, Eval(a(k)))
                Case "IFERROR"
                    Dim v = Vals(Eval(a(0)))
                    If TypeOf v Is FormulaError Then Return Eval(a(1))
                    If Not TypeOf v Is Object(,) Then Return v
                    Dim alt As Object = Nothing
                    Return Map1(v, Function(x)
                                       If Not TypeOf x Is FormulaError Then Return x
                                       ' The alternative is cut to one value and used for every
                                       ' failing element, where Excel would pair array elements
                                       ' position by position.
                                       If alt Is Nothing Then alt = Scalar(Eval(a(1)))
                                       Return alt
                                   End Function)
                Case "ISNUMBER" : Return Map1(Eval(a(0)), Function(x) TypeOf x Is Double)
                Case "LEN"
                    Return Map1(Eval(a(0)), Function(x)
                                                Dim s = Txt(x)
                                                Return If(TypeOf s Is FormulaError, s, CDbl(CStr(s).Length))
                                            End Function)
                Case "TRIM"
                    Return Map1(Eval(a(0)), Function(x)
                                                Dim s = Txt(x)
                                                If TypeOf s Is FormulaError Then Return s
                                                Return String.Join(" ", CStr(s).Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
                                            End Function)
                Case "MONTH"
                    Return Map1(Eval(a(0)), Function(x)
                                                Dim d = Num(x)
                                                If TypeOf d Is FormulaError Then Return d
                                                If CDbl(d) < 0 Then Return FormulaError.Num
                                                ' Serial 0 becomes 31 Dec 1899 after the shift, so
                                                ' MONTH(0) gives 12 here, while Excel gives 1.
                                                Return CDbl(DateTime.FromOADate(If(CDbl(d) < 60, CDbl(d) + 1, CDbl(d))).Month)
                                            End Function)
                Case "MOD"
                    Return Map2(Eval(a(0)), Eval(a(1)), Function(x, y)
                                                             Dim p = Num(x), q = Num(y)
                                                             If TypeOf p Is FormulaError Then Return p
                                                             If TypeOf q Is FormulaError Then Return q
                                                             If CDbl(q) = 0 Then Return FormulaError.Div0
                                                             Return R15(CDbl(p) - CDbl(q) * Math.Floor(CDbl(p) / CDbl(q)))
                                                         End Function)
                Case "ROW", "COLUMN"
                    Dim isRow = name = "ROW"
                    If a.Count = 0 Then Return CDbl(If(isRow, curRow, curCol))
                    Dim v = Eval(a(0))
                    If TypeOf v Is FormulaError Then Return v
                    Dim rf = TryCast(v, Ref)
                    If rf Is Nothing Then Return FormulaError.Value
                    Dim n = If(isRow, rf.R2 - rf.R1, rf.C2 - rf.C1)
                    If n = 0 Then Return CDbl(If(isRow, rf.R1, rf.C1))
                    Dim res(If(isRow, n, 0), If(isRow, 0, n)) As Object
                    For i = 0 To n
                        res(If(isRow, i, 0), If(isRow, 0, i)) = CDbl(If(isRow, rf.R1, rf.C1) + i)
                    Next
                    Return res
                Case "SUM", "MIN", "MAX"
                    Dim nums As New List(Of Double)
                    Dim e = Collect(a, nums, 0)
                    If e IsNot Nothing Then Return e
                    If nums.Count = 0 Then Return 0.0
                    Return If(name = "SUM", nums.Sum(), If(name = "MIN", nums.Min(), nums.Max()))
                Case "SUBTOTAL"
                    Dim fn = Num(Scalar(Eval(a(0))))
                    If TypeOf fn Is FormulaError Then Return fn
                    ' Only sums (9 and 109) are supported; Excel's other SUBTOTAL functions, such
                    ' as 1 (average) or 3 (count), give #VALUE! here.
                    If CDbl(fn) <> 9 AndAlso CDbl(fn) <> 109 Then Return FormulaError.Value
                    Dim nums As New List(Of Double)
                    Dim e = Collect(a.Skip(1), nums, CInt(fn))
                    Return If(e, CObj(nums.Sum()))
                Case "SUMPRODUCT" : Return SumProduct(a)
                Case "MATCH" : Return Match(a)
                Case "INDEX" : Return Index(a)
                ' Any function not handled above gives #NAME?, where Excel would compute it.
                Case Else : Return FormulaError.Name
            End Select
        End Function

        ' Numbers of SUM/MIN/MAX/SUBTOTAL arguments: ranges and arrays give only their numbers,
        ' direct values are coerced. SUBTOTAL skips cells holding SUBTOTAL (109 also hidden rows).
        Private Function Collect(args As IEnumerable(Of Node), nums As List(Of Double), subtotal As Integer) As FormulaError
            For Each arg In args
                Dim v = Eval(arg)
                Dim rf = TryCast(v, Ref)
                If rf IsNot Nothing Then
                    rf = Clip(rf)
                    For r = rf.R1 To rf.R2
                        ' Hidden rows are skipped only for 109. Function 9 counts rows hidden by
                        ' an AutoFilter, which Excel leaves out of SUBTOTAL for every function
                        ' number.
                        If subtotal = 109 AndAlso rf.Sh.Row(r).IsHidden Then Continue For
                        For c = rf.C1 To rf.C2
                            If subtotal > 0 Then
                                Dim cell = rf.Sh.Cell(r, c)
                                If cell.HasFormula AndAlso cell.FormulaA1.ToUpperInvariant().Contains("SUBTOTAL(") Then Continue For
                            End If
                            Dim x = Value(rf.Sh, r, c)
                            If TypeOf x Is FormulaError Then Return x
                            If TypeOf x Is Double Then nums.Add(CDbl(x))
                        Next
                    Next
                ElseIf TypeOf v Is Object(,) Then
                    For Each x In CType(v, Object(,))
                        If TypeOf x Is FormulaError Then Return x
                        If TypeOf x Is Double Then nums.Add(CDbl(x))
                    Next
                Else
                    v = Num(v)
                    If TypeOf v Is FormulaError Then Return v
                    nums.Add(CDbl(v))
                End If
            Next
            Return Nothing
        End Function

        Private Function SumProduct(a As List(Of Node)) As Object
            Dim arrs As New List(Of Object(,))
            For Each arg In a
                Dim v = Vals(Eval(arg))
                If TypeOf v Is FormulaError Then Return v
                arrs.Add(If(TryCast(v, Object(,)), New Object(,) {{v}}))
                If arrs(0).GetLength(0) <> arrs.Last().GetLength(0) OrElse arrs(0).GetLength(1) <> arrs.Last().GetLength(1) Then Return FormulaError.Value
            Next
            Dim sum = 0.0
            For i = 0 To arrs(0).GetLength(0) - 1
                For j = 0 To arrs(0).GetLength(1) - 1
                    Dim p = 1.0
                    For Each arr In arrs
                        Dim x = arr(i, j)
                        If TypeOf x Is FormulaError Then Return x
                        p *= If(TypeOf x Is Double, CDbl(x), 0.0)
                    Next
                    sum += p
                Next
            Next
            Return sum
        End Function

        ' MATCH: type 0 first equal item; 1 (default) largest item <= value in ascending data; -1 the reverse
        Private Function Match(a As List(Of Node)) As Object
            Dim look = Scalar(Eval(a(0)))
            If TypeOf look Is FormulaError Then Return look
            If look Is Nothing Then Return FormulaError.NA
            Dim v = Vals(Eval(a(1)))
            If TypeOf v Is FormulaError Then Return v
            Dim arr = If(TryCast(v, Object(,)), New Object(,) {{v}})
            If arr.GetLength(0) > 1 AndAlso arr.GetLength(1) > 1 Then Return FormulaError.NA
            Dim kind = 1.0
            If a.Count > 2 AndAlso a(2).Kind <> "M"c Then
                Dim t = Num(Scalar(Eval(a(2))))
                If TypeOf t Is FormulaError Then Return t
                kind = Math.Sign(CDbl(t))
            End If
            Dim found = 0, i = 0
            For Each x In arr
                i += 1
                If x Is Nothing OrElse TypeOf x Is FormulaError OrElse Rank(x) <> Rank(look) Then Continue For
                Dim c = Order(x, look)
                If kind = 0 Then
                    ' Text is compared whole, so the wildcards * ? ~ that Excel honours in an
                    ' exact MATCH are treated as plain characters.
                    If c = 0 Then Return CDbl(i)
                ElseIf c * kind <= 0 Then
                    ' Approximate match scans in order and stops at the first larger item. Excel
                    ' uses a binary search, so on unsorted data the two can return different
                    ' positions.
                    found = i
                Else
                    Exit For
                End If
            Next
            Return If(found = 0, FormulaError.NA, CObj(CDbl(found)))
        End Function

        ' INDEX(source, row, col): 0 or omitted means the whole row/column; a reference gives a reference
        Private Function Index(a As List(Of Node)) As Object
            Dim src = Eval(a(0))
            If TypeOf src Is FormulaError Then Return src
            ' Only the row and column arguments are read; Excel's fourth argument, area_num, is
            ' ignored.
            Dim ix(1) As Integer
            For k = 0 To 1
                If a.Count > k + 1 AndAlso a(k + 1).Kind <> "M"c Then
                    Dim t = Num(Scalar(Eval(a(k + 1))))
                    If TypeOf t Is FormulaError Then Return t
                    If CDbl(t) < 0 Then Return FormulaError.Value
                    ix(k) = CInt(Math.Truncate(CDbl(t)))
                End If
            Next
            Dim rf = TryCast(src, Ref), arr = TryCast(src, Object(,))
            If rf Is Nothing AndAlso arr Is Nothing Then arr = New Object(,) {{src}}
            Dim nr = If(rf Is Nothing, arr.GetLength(0), rf.R2 - rf.R1 + 1)
            Dim nc = If(rf Is Nothing, arr.GetLength(1), rf.C2 - rf.C1 + 1)
            If a.Count = 2 AndAlso nr = 1 Then ix(1) = ix(0) : ix(0) = 0
            If ix(0) > nr OrElse ix(1) > nc Then Return FormulaError.Ref
            Dim r1 = If(ix(0) = 0, 1, ix(0)), r2 = If(ix(0) = 0, nr, ix(0))
            Dim c1 = If(ix(1) = 0, 1, ix(1)), c2 = If(ix(1) = 0, nc, ix(1))
            If rf IsNot Nothing Then Return New Ref(rf.Sh, rf.R1 + r1 - 1, rf.C1 + c1 - 1, rf.R1 + r2 - 1, rf.C1 + c2 - 1)
            If r1 = r2 AndAlso c1 = c2 Then Return arr(r1 - 1, c1 - 1)
            Dim res(r2 - r1, c2 - c1) As Object
            For i = r1 To r2
                For j = c1 To c2
                    res(i - r1, j - c1) = arr(i - 1, j - 1)
                Next
            Next
            Return res
        End Function
    End Class

End Namespace
