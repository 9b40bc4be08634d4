' Stand-in for NetOffice and Excel, built on ClosedXML: fonts, fills, borders, conditional formats and validation.
Imports ClosedXML.Excel
Imports NetOffice.ExcelApi.Enums

Namespace NetOffice.ExcelApi

    ''' <summary>Converts between VB RGB() numbers (BGR, as Excel's .Color) and ClosedXML colours.</summary>
    Friend Module ColorCode
        Friend Function ToXl(bgr As Object) As XLColor
            Dim v As Integer = CInt(bgr)
            Return XLColor.FromArgb(255, v And &HFF, (v >> 8) And &HFF, (v >> 16) And &HFF)
        End Function

        Friend Function FromXl(c As XLColor, Optional theme As IXLTheme = Nothing) As Integer
            Try
                If c.ColorType = XLColorType.Theme AndAlso theme IsNot Nothing Then c = theme.ResolveThemeColor(c.ThemeColor)
                Dim d As System.Drawing.Color = c.Color
                Return d.R + d.G * 256 + d.B * 65536
            Catch
                Return &HFFFFFF
            End Try
        End Function
    End Module

    ''' <summary>The font of a range or of a conditional format.</summary>
    Public Class CellFont
        Private ReadOnly Target As Func(Of IXLFont)

        Friend Sub New(target As Func(Of IXLFont))
            Me.Target = target
        End Sub

        ''' <summary>
        ''' Font properties here are write-only, where Excel's can also be read.
        ''' </summary>
        Public WriteOnly Property Bold As Object
            Set(value As Object)
                Target().Bold = CBool(value)
            End Set
        End Property

        Public WriteOnly Property Size As Object
            Set(value As Object)
                Target().FontSize = CDbl(value)
            End Set
        End Property

        Public WriteOnly Property Name As Object
            Set(value As Object)
                Target().FontName = CStr(value)
            End Set
        End Property

        Public WriteOnly Property Color As Object
            Set(value As Object)
                Target().FontColor = ToXl(value)
            End Set
        End Property

        Public WriteOnly Property Strikethrough As Object
            Set(value As Object)
                Target().Strikethrough = CBool(value)
            End Set
        End Property

        ''' <summary>
        ''' These two only store what is set. Unlike Excel's Font, setting them changes no colour in
        ''' the workbook.
        ''' </summary>
        Public Property TintAndShade As Object
        Public Property ThemeColor As Object
    End Class

    ''' <summary>Solid fill; Color reads back the value set (or loaded) in the same encoding.</summary>
    Public Class Interior
        Private ReadOnly Rng As Range

        Friend Sub New(rng As Range)
            Me.Rng = rng
        End Sub

        Public Property Color As Object
            Get
                ' Only the top-left cell is read, where Excel returns Null when the cells of the
                ' range differ in colour.
                Dim f As IXLFill = Rng.Ws.Cell(Rng.R1, Rng.C1).Style.Fill
                If f.PatternType = XLFillPatternValues.None Then Return &HFFFFFF
                Return FromXl(f.BackgroundColor, Rng.Ws.Workbook.Theme)
            End Get
            Set(value As Object)
                Dim s As IXLStyle = Rng.Style()
                s.Fill.PatternType = XLFillPatternValues.Solid
                s.Fill.BackgroundColor = ToXl(value)
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Object
            Set(value As Object)
                ' Any value other than xlColorIndexNone is ignored, where Excel would apply that
                ' palette colour.
                If CInt(value) = XlColorIndex.xlColorIndexNone Then Rng.Style().Fill.SetPatternType(XLFillPatternValues.None).Fill.SetBackgroundColor(XLColor.NoColor)
            End Set
        End Property
    End Class

    ''' <summary>Borders of a range: LineStyle for every cell edge, or one edge through Item.</summary>
    Public Class Borders
        Private ReadOnly Rng As Range

        Friend Sub New(rng As Range)
            Me.Rng = rng
        End Sub

        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                Return New Border(Rng, Index)
            End Get
        End Property

        ''' <summary>True or xlContinuous: thin lines on all edges of every cell; xlLineStyleNone removes them.</summary>
        Public WriteOnly Property LineStyle As Object
            Set(value As Object)
                ' Every value other than False or xlLineStyleNone becomes a thin solid line, so
                ' dashed or dotted styles come out solid, unlike Excel.
                Dim b As XLBorderStyleValues = If(TypeOf value Is Boolean AndAlso Not CBool(value) OrElse CInt(value) = Enums.XlLineStyle.xlLineStyleNone,
                                                  XLBorderStyleValues.None, XLBorderStyleValues.Thin)
                Dim s As IXLStyle = Rng.Style()
                s.Border.LeftBorder = b : s.Border.RightBorder = b : s.Border.TopBorder = b : s.Border.BottomBorder = b
            End Set
        End Property
    End Class

    ''' <summary>One edge of a range; the edge cells get the line.</summary>
    Public Class Border
        Private ReadOnly Rng As Range
        Private ReadOnly Index As XlBordersIndex

        Friend Sub New(rng As Range, index As XlBordersIndex)
            Me.Rng = rng : Me.Index = index
        End Sub

        Private Sub Apply(b As XLBorderStyleValues)
            Dim r As Range = Rng
            Select Case Index
                Case XlBordersIndex.xlEdgeLeft : Part(r.R1, r.C1, r.R2, r.C1).LeftBorder = b
                Case XlBordersIndex.xlEdgeRight : Part(r.R1, r.C2, r.R2, r.C2).RightBorder = b
                Case XlBordersIndex.xlEdgeTop : Part(r.R1, r.C1, r.R1, r.C2).TopBorder = b
                Case XlBordersIndex.xlEdgeBottom : Part(r.R2, r.C1, r.R2, r.C2).BottomBorder = b
                Case XlBordersIndex.xlInsideHorizontal
                    If r.R2 > r.R1 Then
                        Part(r.R1, r.C1, r.R2 - 1, r.C2).BottomBorder = b
                        Part(r.R1 + 1, r.C1, r.R2, r.C2).TopBorder = b
                    End If
            End Select
        End Sub

        Private Function Part(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As IXLBorder
            Return New Range(Rng.Sheet, r1, c1, r2, c2).Style().Border
        End Function

        Public WriteOnly Property Weight As Object
            Set(value As Object)
                ' Only xlMedium is kept; any other weight, such as thick or hairline, gives a thin
                ' line, unlike Excel.
                Apply(If(CInt(value) = XlBorderWeight.xlMedium, XLBorderStyleValues.Medium, XLBorderStyleValues.Thin))
            End Set
        End Property

        Public WriteOnly Property LineStyle As Object
            Set(value As Object)
                Apply(If(CInt(value) = Enums.XlLineStyle.xlLineStyleNone, XLBorderStyleValues.None, XLBorderStyleValues.Thin))
            End Set
        End Property
    End Class

    ''' <summary>The conditional formats that touch a range, in priority order (the sheet's list order).</summary>
    Public Class FormatConditions
        Private ReadOnly Rng As Range

        Friend Sub New(rng As Range)
            Me.Rng = rng
        End Sub

        Private Function Mine() As List(Of IXLConditionalFormat)
            Return Rng.Ws.ConditionalFormats.Where(Function(cf) cf.Ranges.Any(Function(x) x.Intersects(Rng.XlRange()))).
                ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Mine().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As FormatCondition
            Get
                Return New FormatCondition(Rng.Ws, Mine()(CInt(Index) - 1))
            End Get
        End Property

        ''' <summary>A "cell value equals Formula1" rule (relative to the range's top-left cell).</summary>
        Public Function Add(Type As XlFormatConditionType, Optional [Operator] As Object = Nothing,
                            Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing) As FormatCondition
            ' Type, Operator and Formula2 are ignored, so every rule added is "cell equals
            ' Formula1", where Excel would honour xlBetween and the other operators.
            Dim f As String = CStr(Formula1)     ' "=..." is a formula for ClosedXML too
            Dim cf As IXLConditionalFormat = Rng.XlRange().AddConditionalFormat()
            cf.WhenEquals(f)
            Return New FormatCondition(Rng.Ws, cf)
        End Function

        Public Sub Delete()
            Dim gone As List(Of IXLConditionalFormat) = Mine()
            Rng.Ws.ConditionalFormats.Remove(Function(cf) gone.Contains(cf))
        End Sub
    End Class

    Public Class FormatCondition
        Private ReadOnly Ws As IXLWorksheet
        Private ReadOnly Cf As IXLConditionalFormat

        Friend Sub New(ws As IXLWorksheet, cf As IXLConditionalFormat)
            Me.Ws = ws : Me.Cf = cf
        End Sub

        ''' <summary>Makes this rule the first one (lowest priority number).</summary>
        Public Sub SetFirstPriority()
            Dim all As List(Of IXLConditionalFormat) = Ws.ConditionalFormats.ToList()
            Ws.ConditionalFormats.RemoveAll()
            Ws.ConditionalFormats.Add(Cf)
            For Each x As IXLConditionalFormat In all
                If x IsNot Cf Then Ws.ConditionalFormats.Add(x)
            Next
        End Sub

        Public ReadOnly Property Font As CellFont
            Get
                Return New CellFont(Function() Cf.Style.Font)
            End Get
        End Property

        Public WriteOnly Property StopIfTrue As Boolean
            Set(value As Boolean)
                Cf.SetStopIfTrue(value)
            End Set
        End Property

        ''' <summary>
        ''' Does nothing here, whereas NetOffice's Dispose releases the underlying COM object.
        ''' </summary>
        Public Sub Dispose()
        End Sub
    End Class

    ''' <summary>Data validation of a range (a drop-down list).</summary>
    Public Class Validation
        Private ReadOnly Rng As Range

        Friend Sub New(rng As Range)
            Me.Rng = rng
        End Sub

        Public Sub Delete()
            Rng.XlRange().Clear(XLClearOptions.DataValidation)
        End Sub

        Public Sub Add(Type As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing,
                       Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
            ' Type and Operator are ignored, so every validation added is a list, unlike Excel.
            Dim dv As IXLDataValidation = Rng.XlRange().CreateDataValidation()
            dv.List(CStr(Formula1).TrimStart("="c), True)
            If AlertStyle IsNot Nothing AndAlso CInt(AlertStyle) = XlDVAlertStyle.xlValidAlertWarning Then dv.ErrorStyle = XLErrorStyle.Warning
        End Sub
    End Class

End Namespace
