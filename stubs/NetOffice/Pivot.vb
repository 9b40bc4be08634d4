' Stand-in for NetOffice and Excel, built on ClosedXML: pivot caches, tables and fields as ClosedXML pivot tables.
Imports ClosedXML.Excel
Imports NetOffice.ExcelApi.Enums

Namespace NetOffice.ExcelApi

    Public Class PivotCaches
        ''' <summary>A cache over SourceData, whose first row holds the field names.</summary>
        Public Function Create(SourceType As XlPivotTableSourceType, Optional SourceData As Object = Nothing, Optional Version As Object = Nothing) As PivotCache
            Return New PivotCache(CType(SourceData, Range))
        End Function
    End Class

    Public Class PivotCache
        Friend ReadOnly Source As Range

        Friend Sub New(source As Range)
            Me.Source = source
        End Sub

        Public Function CreatePivotTable(TableDestination As Object, Optional TableName As Object = Nothing,
                                         Optional ReadData As Object = Nothing, Optional DefaultVersion As Object = Nothing) As PivotTable
            Dim dest As Range = CType(TableDestination, Range)
            Dim name As String = If(TableName Is Nothing, "PivotTable" & (dest.Ws.PivotTables.Count() + 1), CStr(TableName))
            Return New PivotTable(Me, dest.Ws.PivotTables.Add(name, dest.Ws.Cell(dest.R1, dest.C1), Source.XlRange()))
        End Function

        Public Sub Dispose()
        End Sub
    End Class

    Public Class PivotTable
        Private ReadOnly Cache As PivotCache
        Friend ReadOnly Pt As IXLPivotTable

        Friend Sub New(cache As PivotCache, pt As IXLPivotTable)
            Me.Cache = cache : Me.Pt = pt
        End Sub

        ''' <summary>The field with this header text; throws when there is none.</summary>
        Public Function PivotFields(Optional Index As Object = Nothing) As PivotField
            Dim s As Range = Cache.Source
            For c As Integer = s.C1 To s.C2
                Dim h As Object = Range.CellValue(s.Ws, s.R1, c)
                ' Only a header text matches here. Excel's PivotFields also takes a position
                ' number, so PivotFields(1) gives the first field there but throws in this stub
                ' unless a header reads "1".
                If h IsNot Nothing AndAlso CStr(h) = CStr(Index) Then Return New PivotField(Me, CStr(Index))
            Next
            Throw New ArgumentException("No pivot field " & CStr(Index))
        End Function

        Public WriteOnly Property TableStyle2 As Object
            Set(value As Object)
                Dim t As XLPivotTableTheme
                If [Enum].TryParse(CStr(value), t) Then Pt.Theme = t
            End Set
        End Property

        Public WriteOnly Property ShowTableStyleRowStripes As Boolean
            Set(value As Boolean)
                Pt.ShowRowStripes = value
            End Set
        End Property

        Public WriteOnly Property ShowTableStyleColumnStripes As Boolean
            Set(value As Boolean)
                Pt.ShowColumnStripes = value
            End Set
        End Property

        Public WriteOnly Property CompactLayoutColumnHeader As String
            Set(value As String)
                Pt.ColumnHeaderCaption = value
            End Set
        End Property

        Public WriteOnly Property CompactLayoutRowHeader As String
            Set(value As String)
                Pt.RowHeaderCaption = value
            End Set
        End Property

        Public Sub Dispose()
        End Sub
    End Class

    Public Class PivotField
        Private ReadOnly Table As PivotTable
        Private ReadOnly Name As String
        Private Val As IXLPivotValue

        Friend Sub New(table As PivotTable, name As String)
            Me.Table = table : Me.Name = name
        End Sub

        Public WriteOnly Property Orientation As XlPivotFieldOrientation
            Set(value As XlPivotFieldOrientation)
                Select Case value
                    Case XlPivotFieldOrientation.xlRowField : Table.Pt.RowLabels.Add(Name)
                    Case XlPivotFieldOrientation.xlColumnField : Table.Pt.ColumnLabels.Add(Name)
                    Case XlPivotFieldOrientation.xlDataField : Val = Table.Pt.Values.Add(Name)
                End Select
            End Set
        End Property

        Public WriteOnly Property [Function] As XlConsolidationFunction
            Set(value As XlConsolidationFunction)
                ' The value is ignored and every call sets Sum, unlike Excel, which applies the
                ' function given, such as xlCount or xlAverage.
                If Val IsNot Nothing Then Val.SummaryFormula = XLPivotSummary.Sum
            End Set
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                If Val IsNot Nothing Then Val.NumberFormat.Format = value
            End Set
        End Property

        Public Sub Dispose()
        End Sub
    End Class

End Namespace
