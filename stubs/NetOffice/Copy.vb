' Stand-in for NetOffice and Excel, built on ClosedXML: range copies, row sorting and the #REF! part of deletes.
Imports ClosedXML.Excel
Imports System.Text.RegularExpressions

Namespace NetOffice.ExcelApi

    Partial Public Class Range

        ''' <summary>Copies this range to the top-left cell of dst: values, formulas (relative references shifted) and formats.
        ''' Overlapping source and destination go through a scratch copy (ClosedXML's CopyTo would lose data).
        ''' Whole rows/columns are cut at the last used column/row and take their heights/widths and hidden flags.</summary>
        Friend Sub CopyTo(dst As Range)
            Dim lastR As Integer = R2, lastC As Integer = C2
            If WholeRows Then lastC = Math.Max(LastUsed(Ws, False), LastUsed(dst.Ws, False))
            If WholeColumns Then lastR = Math.Max(LastUsed(Ws, True), LastUsed(dst.Ws, True))
            If lastR < R1 OrElse lastC < C1 Then Return
            Dim h As Integer = lastR - R1 + 1, w As Integer = lastC - C1 + 1
            Dim src As IXLRange = Ws.Range(R1, C1, lastR, lastC)
            Dim rows As New List(Of Tuple(Of Double, Boolean)), cols As New List(Of Tuple(Of Double, Boolean))
            If WholeRows Then
                For r As Integer = R1 To lastR : rows.Add(Tuple.Create(Ws.Row(r).Height, Ws.Row(r).IsHidden)) : Next
            End If
            If WholeColumns Then
                For c As Integer = C1 To lastC : cols.Add(Tuple.Create(Ws.Column(c).Width, Ws.Column(c).IsHidden)) : Next
            End If
            Dim overlap As Boolean = dst.Ws Is Ws AndAlso dst.R1 <= lastR AndAlso dst.R1 + h - 1 >= R1 AndAlso dst.C1 <= lastC AndAlso dst.C1 + w - 1 >= C1
            If overlap Then
                Using scratch As New XLWorkbook()
                    Dim s As IXLWorksheet = scratch.Worksheets.Add(Ws.Name)
                    src.CopyTo(s.Cell(R1, C1))
                    s.Range(R1, C1, lastR, lastC).CopyTo(dst.Ws.Cell(dst.R1, dst.C1))
                End Using
            Else
                src.CopyTo(dst.Ws.Cell(dst.R1, dst.C1))
            End If
            For i As Integer = 0 To rows.Count - 1
                Dim row As IXLRow = dst.Ws.Row(dst.R1 + i)
                row.Height = rows(i).Item1
                If rows(i).Item2 Then row.Hide() Else row.Unhide()
            Next
            For i As Integer = 0 To cols.Count - 1
                Dim col As IXLColumn = dst.Ws.Column(dst.C1 + i)
                col.Width = cols(i).Item1
                If cols(i).Item2 Then col.Hide() Else col.Unhide()
            Next
        End Sub

        ''' <summary>The last used row (or column) of a sheet, formats included; 0 when empty.</summary>
        Private Shared Function LastUsed(ws As IXLWorksheet, row As Boolean) As Integer
            Dim u As IXLRange = ws.RangeUsed(XLCellsUsedOptions.All)
            If u Is Nothing Then Return 0
            Return If(row, u.RangeAddress.LastAddress.RowNumber, u.RangeAddress.LastAddress.ColumnNumber)
        End Function

        ''' <summary>Stable ascending sort of the rows by the key columns (Excel's order: numbers and dates, text,
        ''' FALSE, TRUE, errors; blanks last). Rows move with their formats; formulas keep their R1C1 meaning.</summary>
        Friend Sub SortRows(keys As List(Of Integer))
            Dim n As Integer = R2 - R1 + 1
            If keys.Count = 0 OrElse n < 2 Then Return
            Dim vals(n - 1)() As Object
            For i As Integer = 0 To n - 1
                Dim r As Integer = R1 + i
                vals(i) = keys.Select(Function(k) CellValue(Ws, r, k)).ToArray()
            Next
            Dim order As Integer() = Enumerable.Range(0, n).OrderBy(Function(i) vals(i), New RowComparer()).ToArray()
            If order.Select(Function(o, i) o = i).All(Function(b) b) Then Return
            Dim lastC As Integer = If(WholeRows, LastUsed(Ws, False), C2)
            ' snapshot in a scratch book at the same address, then write each moved cell back by hand
            ' (ClosedXML's CopyTo would also move and split the conditional formats)
            Using scratch As New XLWorkbook()
                Dim s As IXLWorksheet = scratch.Worksheets.Add(Ws.Name)
                Ws.Range(R1, C1, R2, lastC).CopyTo(s.Cell(R1, C1))
                For i As Integer = 0 To n - 1
                    If order(i) = i Then Continue For
                    For c As Integer = C1 To lastC
                        Dim src As IXLCell = s.Cell(R1 + order(i), c), dst As IXLCell = Ws.Cell(R1 + i, c)
                        If src.HasFormula Then dst.FormulaR1C1 = src.FormulaR1C1 Else dst.Value = src.Value
                        dst.Style = src.Style
                    Next
                Next
            End Using
        End Sub

        ' A reference in formula text: optional sheet, then a cell, an area, whole columns or whole rows.
        Private Shared ReadOnly RefPattern As New Regex(
            "(?<![\w.$])(?:(?<sheet>'(?:[^']|'')+'|[^\s!'""(),:=+\-*/&<>^%{};]+)!)?" &
            "(?<ref>\$?(?<c1>[A-Za-z]{1,3})\$?(?<r1>\d+)(?::\$?(?<c2>[A-Za-z]{1,3})\$?(?<r2>\d+))?|\$?(?<c1>[A-Za-z]{1,3}):\$?(?<c2>[A-Za-z]{1,3})|\$?(?<r1>\d+):\$?(?<r2>\d+))(?![\w(!])")

        ''' <summary>Before deleting rows (or columns) first..last of this sheet: references that lie wholly inside
        ''' the block become #REF!, in every formula of the book (ClosedXML would move them to a neighbour).</summary>
        Friend Sub MarkDeletedReferences(byRow As Boolean, first As Integer, last As Integer)
            For Each sh As IXLWorksheet In Ws.Workbook.Worksheets
                For Each cell As IXLCell In sh.CellsUsed(XLCellsUsedOptions.Contents).Where(Function(x) x.HasFormula).ToList()
                    Dim parts() As String = cell.FormulaA1.Split(""""c)
                    For i As Integer = 0 To parts.Length - 1 Step 2
                        parts(i) = RefPattern.Replace(parts(i), Function(m) If(Inside(m, sh, byRow, first, last), "#REF!", m.Value))
                    Next
                    Dim f As String = String.Join("""", parts)
                    If f <> cell.FormulaA1 Then cell.FormulaA1 = f
                Next
            Next
        End Sub

        Private Function Inside(m As Match, sh As IXLWorksheet, byRow As Boolean, first As Integer, last As Integer) As Boolean
            Dim name As String = If(m.Groups("sheet").Success, m.Groups("sheet").Value, Nothing)
            If name Is Nothing Then
                If sh IsNot Ws Then Return False
            Else
                If name.StartsWith("'") Then name = name.Substring(1, name.Length - 2).Replace("''", "'")
                If Not String.Equals(name, Ws.Name, StringComparison.OrdinalIgnoreCase) Then Return False
            End If
            Dim g1 As Group = m.Groups(If(byRow, "r1", "c1")), g2 As Group = m.Groups(If(byRow, "r2", "c2"))
            If Not g1.Success Then Return False
            Dim a As Integer = If(byRow, CInt(g1.Value), ColumnNumber(g1.Value))
            Dim b As Integer = If(Not g2.Success, a, If(byRow, CInt(g2.Value), ColumnNumber(g2.Value)))
            Return first <= Math.Min(a, b) AndAlso Math.Max(a, b) <= last
        End Function

        Private Class RowComparer
            Implements IComparer(Of Object())

            ' 0 numbers and dates, 1 text, 2 logicals, 3 errors, 4 blank
            Private Shared Function Rank(v As Object) As Integer
                If v Is Nothing Then Return 4
                If TypeOf v Is Double OrElse TypeOf v Is Date Then Return 0
                If TypeOf v Is String Then Return 1
                If TypeOf v Is Boolean Then Return 2
                Return 3
            End Function

            Public Function Compare(x As Object(), y As Object()) As Integer Implements IComparer(Of Object()).Compare
                For k As Integer = 0 To x.Length - 1
                    Dim a As Object = x(k), b As Object = y(k)
                    Dim d As Integer = Rank(a) - Rank(b)
                    If d = 0 Then
                        Select Case Rank(a)
                            Case 0 : d = CDbl(Plain(a)).CompareTo(CDbl(Plain(b)))
                            Case 1 : d = String.Compare(CStr(a), CStr(b), StringComparison.CurrentCultureIgnoreCase)
                            Case 2 : d = CBool(a).CompareTo(CBool(b)) * -1
                        End Select
                    End If
                    If d <> 0 Then Return d
                Next
                Return 0
            End Function
        End Class

    End Class

End Namespace
