' Stand-in for NetOffice and Excel, built on ClosedXML: a rectangle of cells on a sheet, with Excel's value rules.
Imports ClosedXML.Excel
Imports NetOffice.ExcelApi.Enums

Namespace NetOffice.ExcelApi

    ''' <summary>A cheap throw-away view of a rectangle of a sheet (rows R1..R2, columns C1..C2).</summary>
    Partial Public Class Range
        Implements IEnumerable

        Friend Const MaxRow As Integer = 1048576, MaxCol As Integer = 16384
        Friend Const KindCells As Integer = 0, KindRows As Integer = 1, KindColumns As Integer = 2
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2, Kind As Integer

        Friend Sub New(sheet As _Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As Integer = KindCells)
            Me.Sheet = CType(sheet, Worksheet)
            Me.R1 = Math.Min(r1, r2) : Me.R2 = Math.Max(r1, r2) : Me.C1 = Math.Min(c1, c2) : Me.C2 = Math.Max(c1, c2)
            Me.Kind = kind
        End Sub

        Friend ReadOnly Property Ws As IXLWorksheet
            Get
                Return Sheet.Ws
            End Get
        End Property

        Friend ReadOnly Property WholeRows As Boolean
            Get
                Return C1 = 1 AndAlso C2 = MaxCol
            End Get
        End Property

        Friend ReadOnly Property WholeColumns As Boolean
            Get
                Return R1 = 1 AndAlso R2 = MaxRow
            End Get
        End Property

        ' ---- addressing ----

        ''' <summary>Column number of letters such as "D" or "AB".</summary>
        Friend Shared Function ColumnNumber(s As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In s.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - AscW("A"c) + 1)
            Next
            Return n
        End Function

        ''' <summary>Parses "A1", "$B$4", "A1:F5", "D:G", "$12:$12" on the sheet.</summary>
        Friend Shared Function Parse(sheet As _Worksheet, address As String) As Range
            Dim parts() As String = address.Replace("$", "").Split(":"c)
            Dim a As Integer() = ParseRef(parts(0)), b As Integer() = ParseRef(parts(parts.Length - 1))
            Dim r1 = a(0), c1 = a(1), r2 = b(0), c2 = b(1)
            If r1 = 0 Then r1 = 1 : r2 = MaxRow            ' columns "D:G"
            If c1 = 0 Then c1 = 1 : c2 = MaxCol            ' rows "3:5"
            Return New Range(sheet, r1, c1, r2, c2)
        End Function

        ' {row, column}; 0 where that part is missing
        Private Shared Function ParseRef(s As String) As Integer()
            Dim i As Integer = 0
            Do While i < s.Length AndAlso Char.IsLetter(s(i))
                i += 1
            Loop
            Return {If(i < s.Length, CInt(s.Substring(i)), 0), If(i > 0, ColumnNumber(s.Substring(0, i)), 0)}
        End Function

        ''' <summary>Cells(r, c) relative to the top-left cell; on Rows/Columns one index (or "3:5", "D:G") picks whole rows/columns.</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If ColumnIndex IsNot Nothing Then
                    Dim c As Integer = If(TypeOf ColumnIndex Is String AndAlso Not IsNumeric(ColumnIndex), ColumnNumber(CStr(ColumnIndex)), CInt(ColumnIndex))
                    Dim r As Integer = R1 + CInt(RowIndex) - 1 : c = C1 + c - 1
                    Return New Range(Sheet, r, c, r, c)
                End If
                If Kind = KindRows Then
                    If TypeOf RowIndex Is String AndAlso Not IsNumeric(RowIndex) Then
                        Dim p As Range = Parse(Sheet, CStr(RowIndex))
                        Return New Range(Sheet, R1 + p.R1 - 1, C1, R1 + p.R2 - 1, C2, KindRows)
                    End If
                    Dim r As Integer = R1 + CInt(RowIndex) - 1
                    Return New Range(Sheet, r, C1, r, C2, KindRows)
                ElseIf Kind = KindColumns Then
                    If TypeOf RowIndex Is String AndAlso Not IsNumeric(RowIndex) Then
                        Dim p As Range = Parse(Sheet, CStr(RowIndex))
                        Return New Range(Sheet, R1, C1 + p.C1 - 1, R2, C1 + p.C2 - 1, KindColumns)
                    End If
                    Dim c As Integer = C1 + CInt(RowIndex) - 1
                    Return New Range(Sheet, R1, c, R2, c, KindColumns)
                End If
                If TypeOf RowIndex Is String AndAlso Not IsNumeric(RowIndex) Then
                    Dim p As Range = Parse(Sheet, CStr(RowIndex))
                    Return New Range(Sheet, R1 + p.R1 - 1, C1 + p.C1 - 1, R1 + p.R2 - 1, C1 + p.C2 - 1)
                End If
                Dim i As Integer = CInt(RowIndex) - 1, w As Integer = C2 - C1 + 1
                Return New Range(Sheet, R1 + i \ w, C1 + i Mod w, R1 + i \ w, C1 + i Mod w)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, KindRows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, KindColumns)
            End Get
        End Property

        ''' <summary>Rows for Rows, columns for Columns, else cells.</summary>
        Public ReadOnly Property Count As Integer
            Get
                If Kind = KindRows Then Return R2 - R1 + 1
                If Kind = KindColumns Then Return C2 - C1 + 1
                ' A count above Integer.MaxValue is capped here, unlike Excel, where Count on the
                ' whole sheet raises an overflow error.
                Return CInt(Math.Min(CLng(R2 - R1 + 1) * (C2 - C1 + 1), Integer.MaxValue))
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        ''' <summary>The part of the range that can hold content (whole rows/columns cut at the last used cell).</summary>
        Friend Function Clamp() As Integer()
            Dim lastR As Integer = R2, lastC As Integer = C2
            If WholeColumns OrElse WholeRows Then
                Dim u As IXLRange = Ws.RangeUsed(XLCellsUsedOptions.All)
                If u Is Nothing Then Return {R1, C1, R1 - 1, C1 - 1}
                lastR = Math.Min(R2, u.RangeAddress.LastAddress.RowNumber)
                lastC = Math.Min(C2, u.RangeAddress.LastAddress.ColumnNumber)
            End If
            Return {R1, C1, lastR, lastC}
        End Function

        Friend Function XlRange() As IXLRange
            Return Ws.Range(R1, C1, R2, C2)
        End Function

        ''' <summary>The style of the whole range (sheet, rows, columns or cells).</summary>
        Friend Function Style() As IXLStyle
            If WholeRows AndAlso WholeColumns Then Return Ws.Style
            If WholeRows Then Return Ws.Rows(R1, R2).Style
            If WholeColumns Then Return Ws.Columns(C1, C2).Style
            Return XlRange().Style
        End Function

        ''' <summary>The style of the top-left cell, for reading (a ClosedXML range keeps its own stale style).</summary>
        Friend Function FirstStyle() As IXLStyle
            Return Ws.Cell(R1, C1).Style
        End Function

        ''' <summary>A snapshot of the cells (row-major), or of the rows/columns; whole rows/columns stop at the used part.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of Range), b As Integer() = Clamp()
            If Kind = KindRows Then
                For r As Integer = b(0) To b(2) : list.Add(New Range(Sheet, r, C1, r, C2, KindRows)) : Next
            ElseIf Kind = KindColumns Then
                For c As Integer = b(1) To b(3) : list.Add(New Range(Sheet, R1, c, R2, c, KindColumns)) : Next
            Else
                For r As Integer = b(0) To b(2)
                    For c As Integer = b(1) To b(3) : list.Add(New Range(Sheet, r, c, r, c)) : Next
                Next
            End If
            Return list.GetEnumerator()
        End Function

        ' ---- values ----

        ''' <summary>The value of one cell as Excel gives it: Nothing when empty, Double, String, Boolean, a Date
        ''' for a number in a date format, an error as its Integer code.</summary>
        Friend Shared Function CellValue(ws As IXLWorksheet, r As Integer, c As Integer) As Object
            Dim cell As IXLCell = ws.Cell(r, c)
            Dim v As Object
            If cell.HasFormula Then
                v = FormulaEvaluator.CellValue(ws, r, c)
                If TypeOf v Is FormulaError Then Return CType(v, FormulaError).Code
            Else
                Dim x As XLCellValue = cell.Value
                Select Case x.Type
                    Case XLDataType.Blank : Return Nothing
                    Case XLDataType.Boolean : Return x.GetBoolean()
                    Case XLDataType.Text : Return x.GetText()
                    Case XLDataType.DateTime : Return x.GetDateTime()
                    ' A time value comes back as a Double fraction of a day and skips the
                    ' date-format check below, whereas Excel gives a Date for a cell in a time
                    ' format.
                    Case XLDataType.TimeSpan : Return x.GetTimeSpan().TotalDays
                    Case XLDataType.Error : Return ErrorCode(x.GetError())
                    Case Else : v = x.GetNumber()
                End Select
            End If
            If TypeOf v Is Double AndAlso IsDateFormat(cell) Then
                Dim d As Double = CDbl(v)
                If d >= -657434 AndAlso d < 2958466 Then Return DateTime.FromOADate(d)
            End If
            Return v
        End Function

        Friend Shared Function ErrorCode(e As XLError) As Integer
            Select Case e
                Case XLError.NullValue : Return -2146826288
                Case XLError.DivisionByZero : Return -2146826281
                Case XLError.IncompatibleValue : Return -2146826273
                Case XLError.CellReference : Return -2146826265
                Case XLError.NameNotRecognized : Return -2146826259
                Case XLError.NumberInvalid : Return -2146826252
                Case Else : Return -2146826246
            End Select
        End Function

        Friend Shared Function IsDateFormat(cell As IXLCell) As Boolean
            Dim nf As IXLNumberFormat = cell.Style.NumberFormat
            If Not String.IsNullOrEmpty(nf.Format) Then Return New ExcelNumberFormat.NumberFormat(nf.Format).IsDateTimeFormat
            Dim id As Integer = nf.NumberFormatId
            Return (id >= 14 AndAlso id <= 22) OrElse (id >= 27 AndAlso id <= 36) OrElse (id >= 45 AndAlso id <= 47) OrElse (id >= 50 AndAlso id <= 58)
        End Function

        ''' <summary>A value reduced for comparison: numbers and dates to Double, error codes kept, others as they are.</summary>
        Friend Shared Function Plain(v As Object) As Object
            If TypeOf v Is Date Then Return CDate(v).ToOADate()
            If TypeOf v Is Range Then Return Plain(CType(v, Range).Value)
            If v IsNot Nothing AndAlso Not TypeOf v Is String AndAlso Not TypeOf v Is Boolean AndAlso IsNumeric(v) Then Return CDbl(v)
            Return v
        End Function

        ''' <summary>The cell values of a range (row-major) or the items of an array, or the value itself.</summary>
        Friend Shared Function Values(a As Object) As IEnumerable(Of Object)
            If TypeOf a Is Range Then
                Dim rng As Range = CType(a, Range), list As New List(Of Object)
                Dim b As Integer() = rng.Clamp()
                For r As Integer = b(0) To b(2)
                    For c As Integer = b(1) To b(3) : list.Add(CellValue(rng.Ws, r, c)) : Next
                Next
                Return list
            End If
            If TypeOf a Is Array Then Return CType(a, Array).Cast(Of Object)()
            Return {a}
        End Function

        ''' <summary>One value for one cell, an Object(1 To rows, 1 To columns) array for more.</summary>
        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return CellValue(Ws, R1, C1)
                ' For whole rows or columns the array stops at the last used cell, and an unused
                ' sheet gives a 1-by-1 array of Nothing. Excel returns an array of the full height
                ' or width.
                Dim b As Integer() = Clamp()
                Dim h As Integer = Math.Max(b(2) - b(0) + 1, 1), w As Integer = Math.Max(b(3) - b(1) + 1, 1)
                Dim arr As Object(,) = CType(Array.CreateInstance(GetType(Object), {h, w}, {1, 1}), Object(,))
                For r As Integer = b(0) To b(2)
                    For c As Integer = b(1) To b(3) : arr(r - R1 + 1, c - C1 + 1) = CellValue(Ws, r, c) : Next
                Next
                Return arr
            End Get
            Set(value As Object)
                WriteEach(value, AddressOf SetCellValue)
            End Set
        End Property

        ' Writes an array cell by cell, or one value into every cell (clearing only the used part).
        Private Sub WriteEach(value As Object, setter As Action(Of IXLCell, Object))
            If TypeOf value Is Array AndAlso CType(value, Array).Rank = 2 Then
                Dim a As Array = CType(value, Array)
                Dim lr As Integer = a.GetLowerBound(0), lc As Integer = a.GetLowerBound(1)
                ' Cells of the range beyond the array's size keep their old content here, while
                ' Excel fills them with #N/A.
                For i As Integer = 0 To Math.Min(a.GetLength(0), R2 - R1 + 1) - 1
                    For j As Integer = 0 To Math.Min(a.GetLength(1), C2 - C1 + 1) - 1
                        setter(Ws.Cell(R1 + i, C1 + j), a.GetValue(lr + i, lc + j))
                    Next
                Next
            ElseIf TypeOf value Is Array AndAlso Not TypeOf value Is String Then
                Dim a As Array = CType(value, Array)
                ' A one-dimensional array fills only the first row here, while Excel repeats it
                ' across every row of the range.
                For j As Integer = 0 To Math.Min(a.Length, C2 - C1 + 1) - 1
                    setter(Ws.Cell(R1, C1 + j), a.GetValue(a.GetLowerBound(0) + j))
                Next
            Else
                Dim blank As Boolean = value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "")
                If blank Then
                    For Each cell As IXLCell In CellsWithContent() : setter(cell, Nothing) : Next
                Else
                    For r As Integer = R1 To R2
                        For c As Integer = C1 To C2 : setter(Ws.Cell(r, c), value) : Next
                    Next
                End If
            End If
        End Sub

        Private Function CellsWithContent() As List(Of IXLCell)
            If R1 = R2 AndAlso C1 = C2 Then Return New List(Of IXLCell) From {Ws.Cell(R1, C1)}
            Return XlRange().CellsUsed(XLCellsUsedOptions.Contents).ToList()
        End Function

        ''' <summary>Writes one value as if typed: text that reads as a number, TRUE/FALSE or a date becomes one
        ''' (not in a text-formatted cell; a leading ' keeps text), "" or Nothing empties the cell.</summary>
        Friend Shared Sub SetCellValue(cell As IXLCell, v As Object)
            If TypeOf v Is Range Then v = CType(v, Range).Value
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                cell.Clear(XLClearOptions.Contents)
            ElseIf TypeOf v Is String Then
                Dim s As String = CStr(v)
                If s = "" Then
                    cell.Clear(XLClearOptions.Contents)
                ElseIf s.StartsWith("'") Then
                    cell.Value = s.Substring(1)
                ElseIf cell.Style.NumberFormat.Format = "@" OrElse cell.Style.NumberFormat.NumberFormatId = 49 Then
                    cell.Value = s
                Else
                    Dim d As Double, dt As DateTime
                    If Double.TryParse(s, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, d) Then
                        cell.Value = d
                    ElseIf String.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "FALSE", StringComparison.OrdinalIgnoreCase) Then
                        cell.Value = String.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase)
                    ElseIf (s Like "*#/#*" OrElse s Like "*#-#*") AndAlso DateTime.TryParse(s, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, dt) Then
                        SetDate(cell, dt)
                    Else
                        cell.Value = s
                    End If
                End If
            ElseIf TypeOf v Is Date Then
                SetDate(cell, CDate(v))
            ElseIf TypeOf v Is Boolean Then
                cell.Value = CBool(v)
            ElseIf IsNumeric(v) Then
                cell.Value = CDbl(v)
            Else
                cell.Value = v.ToString()
            End If
        End Sub

        Private Shared Sub SetDate(cell As IXLCell, d As Date)
            Dim general As Boolean = cell.Style.NumberFormat.NumberFormatId = 0 AndAlso String.IsNullOrEmpty(cell.Style.NumberFormat.Format)
            cell.Value = d.ToOADate()
            If general Then cell.Style.NumberFormat.Format = If(d.TimeOfDay.Ticks = 0, "yyyy/m/d", "yyyy/m/d h:mm")
        End Sub

        ''' <summary>"=..." as written for a formula cell, the constant as text otherwise ("" when empty).</summary>
        Public Property Formula As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return CellFormula(Ws.Cell(R1, C1))
                Dim arr As Object(,) = CType(Array.CreateInstance(GetType(Object), {R2 - R1 + 1, C2 - C1 + 1}, {1, 1}), Object(,))
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2 : arr(r - R1 + 1, c - C1 + 1) = CellFormula(Ws.Cell(r, c)) : Next
                Next
                Return arr
            End Get
            Set(value As Object)
                Dim s As String = TryCast(value, String)
                If s IsNot Nothing AndAlso s.StartsWith("=") AndAlso s.Length > 1 AndAlso Not (R1 = R2 AndAlso C1 = C2) Then
                    ' one formula for many cells: relative references follow each cell, as in Excel
                    Dim first As IXLCell = Ws.Cell(R1, C1)
                    first.FormulaA1 = s.Substring(1)
                    Dim rc As String = first.FormulaR1C1
                    For r As Integer = R1 To R2
                        For c As Integer = C1 To C2
                            If r <> R1 OrElse c <> C1 Then Ws.Cell(r, c).FormulaR1C1 = rc
                        Next
                    Next
                Else
                    WriteEach(value, AddressOf SetCellFormula)
                End If
            End Set
        End Property

        Private Shared Function CellFormula(cell As IXLCell) As String
            If cell.HasFormula Then Return "=" & cell.FormulaA1
            Dim v As Object = CellValue(cell.Worksheet, cell.Address.RowNumber, cell.Address.ColumnNumber)
            If v Is Nothing Then Return ""
            If TypeOf v Is Date Then Return CDate(v).ToShortDateString()
            Return CStr(v)
        End Function

        Private Shared Sub SetCellFormula(cell As IXLCell, v As Object)
            Dim s As String = TryCast(v, String)
            If s IsNot Nothing AndAlso s.StartsWith("=") AndAlso s.Length > 1 Then
                cell.FormulaA1 = s.Substring(1)
            Else
                SetCellValue(cell, v)
            End If
        End Sub

        Public ReadOnly Property HasFormula As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return Ws.Cell(R1, C1).HasFormula
                ' This is True when any used cell holds a formula. Excel gives True only when all
                ' cells do, and Null for a mix.
                Return XlRange().CellsUsed().Any(Function(c) c.HasFormula)
            End Get
        End Property

        ''' <summary>No-op: values are computed when read.</summary>
        Public Sub Calculate()
        End Sub

        ' ---- structure ----

        ''' <summary>Removes values, formulas and formats (row heights and column widths stay).</summary>
        Public Sub Clear()
            Dim opts As XLClearOptions = XLClearOptions.All
            If WholeRows AndAlso WholeColumns Then
                Dim u As IXLRange = Ws.RangeUsed(XLCellsUsedOptions.All)
                If u IsNot Nothing Then u.Clear(opts)
                Ws.Style = Ws.Workbook.Style
            ElseIf WholeRows Then
                Ws.Rows(R1, R2).Clear(opts)
            ElseIf WholeColumns Then
                Ws.Columns(C1, C2).Clear(opts)
            Else
                XlRange().Clear(opts)
            End If
        End Sub

        ''' <summary>Removes values and formulas; formats stay.</summary>
        Public Sub ClearContents()
            For Each cell As IXLCell In CellsWithContent()
                cell.Clear(XLClearOptions.Contents)
            Next
        End Sub

        ''' <summary>Deletes whole rows or columns (others shift up); ClosedXML adjusts the references.
        ''' Conditional formats and validations whose cells are all deleted go, as in Excel.</summary>
        Public Sub Delete(Optional Shift As Object = Nothing)
            If WholeRows Then
                MarkDeletedReferences(True, R1, R2)
                Ws.Rows(R1, R2).Delete()
            ElseIf WholeColumns Then
                MarkDeletedReferences(False, C1, C2)
                Ws.Columns(C1, C2).Delete()
            Else
                ' Shift is ignored, so a range that is not whole rows or columns always shifts
                ' cells up. Excel shifts left for xlShiftToLeft and otherwise picks the direction
                ' by the range's shape.
                XlRange().Delete(XLShiftDeletedCells.ShiftCellsUp)
            End If
            Ws.ConditionalFormats.Remove(Function(cf) cf.Ranges.All(Function(x) Not x.RangeAddress.IsValid))
            Ws.DataValidations.Delete(Function(dv) dv.Ranges.All(Function(x) Not x.RangeAddress.IsValid))
        End Sub

        ''' <summary>Sets the sheet's selection; ActiveCell becomes the top-left cell.</summary>
        Public Sub [Select]()
            ' Only the stored selection changes. The sheet is not activated, and selecting on an
            ' inactive sheet raises no error here, unlike Excel.
            Sheet.SelRow = R1 : Sheet.SelCol = C1 : Sheet.SelRow2 = R2 : Sheet.SelCol2 = C2
        End Sub

        ''' <summary>With a destination: copies values, formulas (relative references shifted) and formats,
        ''' reading the whole source first. Without: remembers the range for PasteSpecial.</summary>
        Public Sub Copy(Optional Destination As Object = Nothing)
            If Destination Is Nothing Then
                Sheet.Book.App.Clipboard = Me
            Else
                CopyTo(CType(Destination, Range))
            End If
        End Sub

        ''' <summary>Pastes the formats of the copied range, tiled over this range.</summary>
        Public Sub PasteSpecial(Optional Paste As Object = Nothing, Optional Operation As Object = Nothing,
                                Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing)
            ' All arguments are ignored and only formats are pasted. Excel pastes everything by
            ' default and applies Operation, SkipBlanks and Transpose.
            Dim src As Range = Sheet.Book.App.Clipboard
            If src Is Nothing Then Return
            Dim h As Integer = src.R2 - src.R1 + 1, w As Integer = src.C2 - src.C1 + 1
            Dim styles(h - 1, w - 1) As IXLStyle
            For i As Integer = 0 To h - 1
                For j As Integer = 0 To w - 1 : styles(i, j) = src.Ws.Cell(src.R1 + i, src.C1 + j).Style : Next
            Next
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2 : Ws.Cell(r, c).Style = styles((r - R1) Mod h, (c - C1) Mod w) : Next
            Next
        End Sub

        ' ---- formats ----

        Public WriteOnly Property Locked As Object
            Set(value As Object)
                Style().Protection.Locked = CBool(value)
            End Set
        End Property

        Public WriteOnly Property FormulaHidden As Object
            Set(value As Object)
                Style().Protection.Hidden = CBool(value)
            End Set
        End Property

        ''' <summary>Hidden flag of the rows (or columns for a Columns range).</summary>
        Public WriteOnly Property Hidden As Object
            Set(value As Object)
                If Kind = KindColumns OrElse (WholeColumns AndAlso Not WholeRows) Then
                    If CBool(value) Then Ws.Columns(C1, C2).Hide() Else Ws.Columns(C1, C2).Unhide()
                Else
                    If CBool(value) Then Ws.Rows(R1, R2).Hide() Else Ws.Rows(R1, R2).Unhide()
                End If
            End Set
        End Property

        Public WriteOnly Property RowHeight As Object
            Set(value As Object)
                Ws.Rows(R1, R2).Height = CDbl(value)
            End Set
        End Property

        Public WriteOnly Property ColumnWidth As Object
            Set(value As Object)
                Ws.Columns(C1, C2).Width = CDbl(value)
            End Set
        End Property

        Public WriteOnly Property HorizontalAlignment As Object
            Set(value As Object)
                Dim a As XLAlignmentHorizontalValues = XLAlignmentHorizontalValues.General
                ' Only center and left are mapped; xlRight and every other value fall back to
                ' General, unlike Excel.
                Select Case CInt(value)
                    Case XlHAlign.xlHAlignCenter : a = XLAlignmentHorizontalValues.Center
                    Case XlHAlign.xlHAlignLeft : a = XLAlignmentHorizontalValues.Left
                End Select
                Style().Alignment.Horizontal = a
            End Set
        End Property

        Public WriteOnly Property IndentLevel As Object
            Set(value As Object)
                Dim h As XLAlignmentHorizontalValues = FirstStyle().Alignment.Horizontal
                Dim st As IXLStyle = Style()
                If h <> XLAlignmentHorizontalValues.Left AndAlso h <> XLAlignmentHorizontalValues.Right AndAlso h <> XLAlignmentHorizontalValues.Distributed Then
                    st.Alignment.Horizontal = XLAlignmentHorizontalValues.Left
                End If
                st.Alignment.Indent = CInt(value)
            End Set
        End Property

        Public WriteOnly Property ShrinkToFit As Object
            Set(value As Object)
                Style().Alignment.ShrinkToFit = CBool(value)
            End Set
        End Property

        Public WriteOnly Property NumberFormat As Object
            Set(value As Object)
                Style().NumberFormat.Format = CStr(value)
            End Set
        End Property

        Public WriteOnly Property NumberFormatLocal As Object
            Set(value As Object)
                ' The format is stored as given, with none of the translation from the user's
                ' language that Excel does for NumberFormatLocal.
                NumberFormat = value
            End Set
        End Property

        Public ReadOnly Property Font As CellFont
            Get
                Return New CellFont(Function() Style().Font)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property

        Public ReadOnly Property FormatConditions As FormatConditions
            Get
                Return New FormatConditions(Me)
            End Get
        End Property

        Public ReadOnly Property Validation As Validation
            Get
                Return New Validation(Me)
            End Get
        End Property

        ''' <summary>Approximate distance in points from the sheet's left edge.</summary>
        Public ReadOnly Property Left As Object
            Get
                Dim x As Double = 0
                For c As Integer = 1 To C1 - 1 : x += Ws.Column(c).Width * 5.25 + 3.75 : Next
                Return x
            End Get
        End Property

        ''' <summary>Approximate distance in points from the sheet's top edge.</summary>
        Public ReadOnly Property Top As Object
            Get
                Dim y As Double = 0
                For r As Integer = 1 To R1 - 1 : y += Ws.Row(r).Height : Next
                Return y
            End Get
        End Property

        Public Sub Dispose()
        End Sub
    End Class

End Namespace
