' Stand-in for NetOffice and Excel, built on ClosedXML: the application, its books, its window and WorksheetFunction.
Imports ClosedXML.Excel
Imports NetOffice.ExcelApi.Enums

Namespace NetOffice.ExcelApi

    Public Class _Application
        Friend ReadOnly Books As New List(Of Workbook)
        Friend ActiveBook As Workbook
        Friend Clipboard As Range
        Private ReadOnly Win As New Window(Me)
        Private _visible As Boolean

        Public Property DisplayAlerts As Boolean = True
        Public Property PrintCommunication As Boolean = True
        Public Property SheetsInNewWorkbook As Integer = 1
        Public Property ScreenUpdating As Boolean = True
        Public Property EnableEvents As Boolean = True
        Public Property Calculation As Object = XlCalculation.xlCalculationAutomatic

        ''' <summary>Set by the window while the user edits a cell.</summary>
        Friend Property CellEditing As Boolean

        Public ReadOnly Property Ready As Boolean
            Get
                Return Not CellEditing
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then SheetWindow.Open(CType(Me, Application)) Else SheetWindow.CloseWindow()
            End Set
        End Property

        ''' <summary>Setting it (to 0) forgets the range held by Range.Copy().</summary>
        Public WriteOnly Property CutCopyMode As Object
            Set(value As Object)
                Clipboard = Nothing
            End Set
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return New Workbooks(Me)
            End Get
        End Property

        Friend ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return ActiveBook
            End Get
        End Property

        Friend ReadOnly Property ActiveSheet As Worksheet
            Get
                If ActiveBook Is Nothing Then Return Nothing
                Return ActiveBook.ActiveWorksheet
            End Get
        End Property

        ''' <summary>The top-left cell of the active sheet's selection.</summary>
        Public ReadOnly Property ActiveCell As Range
            Get
                Dim ws As Worksheet = ActiveSheet
                If ws Is Nothing Then Return Nothing
                Return New Range(ws, ws.SelRow, ws.SelCol, ws.SelRow, ws.SelCol)
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return Win
            End Get
        End Property

        Public ReadOnly Property WorksheetFunction As WorksheetFunction
            Get
                Return New WorksheetFunction()
            End Get
        End Property

        ''' <summary>Activates the range's sheet and selects the range; Scroll puts its row at the top.</summary>
        Public Function [Goto](Optional Reference As Object = Nothing, Optional Scroll As Object = Nothing) As Object
            ' A reference that is not a Range does nothing in this stub, whereas Excel also
            ' accepts a reference given as text.
            Dim rng As Range = TryCast(Reference, Range)
            If rng Is Nothing Then Return Nothing
            rng.Sheet.Activate()
            rng.Select()
            If Scroll IsNot Nothing AndAlso CBool(Scroll) Then rng.Sheet.ScrollRow = rng.Row
            Return Nothing
        End Function

    End Class

    Public Class Application
        Inherits _Application
    End Class

    ''' <summary>The open books.</summary>
    Public Class Workbooks
        Private ReadOnly App As _Application

        Friend Sub New(app As _Application)
            Me.App = app
        End Sub

        ''' <summary>A new book with one sheet "Sheet1", named Book1, Book2, ...</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            ' Template and SheetsInNewWorkbook are ignored in this stub, so the new book always
            ' has a single sheet, whereas Excel bases the book on the template or gives it
            ' SheetsInNewWorkbook sheets.
            Dim xl As New XLWorkbook()
            xl.Worksheets.Add("Sheet1")
            Workbook.NewCount += 1
            Return App.AddBook(New Workbook(App, xl, Nothing, "Book" & Workbook.NewCount))
        End Function

        Public Function Open(Filename As Object, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            ' UpdateLinks and ReadOnly are ignored in this stub, whereas Excel honours them and
            ' opens the book read-only when asked.
            Dim path As String = IO.Path.GetFullPath(Workbook.LocalPath(CStr(Filename)))
            Return App.AddBook(New Workbook(App, New XLWorkbook(path), path, Nothing))
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return App.Books.Count
            End Get
        End Property

        ''' <summary>By 1-based position.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                ' Only a number works as Index in this stub, whereas Excel also accepts a book
                ' name.
                Return App.Books(CInt(Index) - 1)
            End Get
        End Property
    End Class

    ''' <summary>The window of the active book: its scroll position and visible rows.</summary>
    Public Class Window
        Private ReadOnly App As _Application

        Friend Sub New(app As _Application)
            Me.App = app
        End Sub

        ''' <summary>Rows the grid shows; set by the window.</summary>
        Friend Property VisibleRowCount As Integer = 30
        Public Property Zoom As Object = 100

        Public Property ScrollRow As Integer
            Get
                Dim ws As Worksheet = App.ActiveSheet
                Return If(ws Is Nothing, 1, ws.ScrollRow)
            End Get
            Set(value As Integer)
                Dim ws As Worksheet = App.ActiveSheet
                If ws IsNot Nothing Then ws.ScrollRow = Math.Max(1, value)
            End Set
        End Property

        Public ReadOnly Property VisibleRange As Range
            Get
                Dim ws As Worksheet = App.ActiveSheet
                Return New Range(ws, ScrollRow, 1, ScrollRow + Math.Max(VisibleRowCount, 1) - 1, 26)
            End Get
        End Property
    End Class

    ''' <summary>Match and Max on cell values.</summary>
    Public Class WorksheetFunction

        ''' <summary>Exact match (dates as serials, text case-insensitive); throws when nothing matches.</summary>
        Public Function Match(Arg1 As Object, Arg2 As Object, Optional Arg3 As Object = Nothing) As Double
            ' Arg3 is ignored, so this stub always looks for an exact match, whereas Excel's
            ' default match type 1 finds the largest value not above the key in ascending data.
            Dim key As Object = Range.Plain(Arg1)
            Dim i As Integer = 0
            For Each v As Object In Range.Values(Arg2)
                i += 1
                v = Range.Plain(v)
                If v Is Nothing OrElse key Is Nothing Then Continue For
                If TypeOf key Is Double AndAlso TypeOf v Is Double Then
                    If CDbl(key) = CDbl(v) Then Return i
                ElseIf TypeOf key Is String AndAlso TypeOf v Is String Then
                    If String.Equals(CStr(key), CStr(v), StringComparison.CurrentCultureIgnoreCase) Then Return i
                ElseIf TypeOf key Is Boolean AndAlso TypeOf v Is Boolean Then
                    If CBool(key) = CBool(v) Then Return i
                End If
            Next
            Throw New InvalidOperationException("Unable to get the Match property of the WorksheetFunction class")
        End Function

        ''' <summary>The largest number (dates count); text, blanks and logicals are ignored; 0 when none.</summary>
        Public Function Max(Arg1 As Object, ParamArray Args() As Object) As Double
            Dim found As Boolean = False, m As Double = 0
            For Each a As Object In New Object() {Arg1}.Concat(Args)
                For Each v As Object In Range.Values(a)
                    If TypeOf v Is Integer Then Continue For    ' an error value
                    v = Range.Plain(v)
                    If TypeOf v Is Double Then
                        If Not found OrElse CDbl(v) > m Then m = CDbl(v)
                        found = True
                    End If
                Next
            Next
            Return m
        End Function
    End Class

    ''' <summary>Styles of a book; Merge is a no-op (copied sheets carry their own formats).</summary>
    Public Class Styles
        Public Function Merge(Workbook As Object) As Object
            Return Nothing
        End Function
    End Class

End Namespace
