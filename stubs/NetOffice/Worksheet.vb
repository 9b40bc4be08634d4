' Stand-in for NetOffice and Excel, built on ClosedXML: a worksheet, its sort, page setup and shapes.
Imports ClosedXML.Excel
Imports NetOffice.ExcelApi.Enums
Imports NetOffice.OfficeApi.Enums

Namespace NetOffice.ExcelApi

    ''' <summary>The one wrapper of a sheet (see _Workbook.Wrap), holding the state Excel keeps beside the cells.</summary>
    Public Class _Worksheet
        Friend ReadOnly Book As _Workbook
        Friend ReadOnly Ws As IXLWorksheet
        Friend SelRow As Integer = 1, SelCol As Integer = 1, SelRow2 As Integer = 1, SelCol2 As Integer = 1
        Friend ScrollRow As Integer = 1
        Friend ReadOnly ShapeList As New List(Of Shape)
        Private ReadOnly SortState As Sort

        Friend Sub New(book As _Workbook, ws As IXLWorksheet)
            Me.Book = book : Me.Ws = ws
            SortState = New Sort(CType(Me, Worksheet))
        End Sub

        ''' <summary>Renames the sheet; throws on a duplicate or invalid name, as Excel does.</summary>
        Public Property Name As String
            Get
                Return Ws.Name
            End Get
            Set(value As String)
                If value = Ws.Name Then Return
                If value = "" OrElse value.Length > 31 OrElse value.IndexOfAny("[]:*?/\".ToCharArray()) >= 0 Then Throw New ArgumentException("Invalid sheet name " & value)
                If Not String.Equals(value, Ws.Name, StringComparison.OrdinalIgnoreCase) AndAlso Book.Xl.Worksheets.Contains(value) Then Throw New ArgumentException("Duplicate sheet name " & value)
                Ws.Name = value
            End Set
        End Property

        Public Property Visible As XlSheetVisibility
            Get
                ' Any state other than Visible reads back as xlSheetVeryHidden, so a sheet hidden
                ' with xlSheetHidden reports very hidden here, while Excel reports the two states
                ' apart.
                Return If(Ws.Visibility = XLWorksheetVisibility.Visible, XlSheetVisibility.xlSheetVisible, XlSheetVisibility.xlSheetVeryHidden)
            End Get
            Set(value As XlSheetVisibility)
                ' Only xlSheetVeryHidden hides the sheet in this stub, and xlSheetHidden makes it
                ' visible, whereas in Excel xlSheetHidden hides the sheet in a way the user can
                ' undo.
                Ws.Visibility = If(value = XlSheetVisibility.xlSheetVeryHidden, XLWorksheetVisibility.VeryHidden, XLWorksheetVisibility.Visible)
            End Set
        End Property

        ''' <summary>Makes this the active sheet of its book and the book the active book.</summary>
        Public Sub Activate()
            Book.ActiveWs = Ws
            Book.App.ActiveBook = CType(Book, Workbook)
        End Sub

        ''' <summary>No-op: formula values are computed when read.</summary>
        Public Sub Calculate()
        End Sub

        Public ReadOnly Property Cells As ExcelApi.Range
            Get
                Return New ExcelApi.Range(Me, 1, 1, ExcelApi.Range.MaxRow, ExcelApi.Range.MaxCol)
            End Get
        End Property

        Public ReadOnly Property Rows As ExcelApi.Range
            Get
                Return New ExcelApi.Range(Me, 1, 1, ExcelApi.Range.MaxRow, ExcelApi.Range.MaxCol, ExcelApi.Range.KindRows)
            End Get
        End Property

        Public ReadOnly Property Columns As ExcelApi.Range
            Get
                Return New ExcelApi.Range(Me, 1, 1, ExcelApi.Range.MaxRow, ExcelApi.Range.MaxCol, ExcelApi.Range.KindColumns)
            End Get
        End Property

        ''' <summary>An address ("A1", "$B$4", "A1:F5", "D:G", "3:5") or the bounding box of two ranges.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As ExcelApi.Range
            Get
                Dim a As ExcelApi.Range = If(TypeOf Cell1 Is ExcelApi.Range, CType(Cell1, ExcelApi.Range), ExcelApi.Range.Parse(Me, CStr(Cell1)))
                If Cell2 Is Nothing Then Return a
                Dim b As ExcelApi.Range = If(TypeOf Cell2 Is ExcelApi.Range, CType(Cell2, ExcelApi.Range), ExcelApi.Range.Parse(Me, CStr(Cell2)))
                Return New ExcelApi.Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
            End Get
        End Property

        ''' <summary>The rectangle of the cells that have content (A1 on an empty sheet).</summary>
        Public ReadOnly Property UsedRange As ExcelApi.Range
            Get
                Dim u As IXLRange = Ws.RangeUsed(XLCellsUsedOptions.AllContents)
                If u Is Nothing Then Return New ExcelApi.Range(Me, 1, 1, 1, 1)
                Return New ExcelApi.Range(Me, u.RangeAddress.FirstAddress.RowNumber, u.RangeAddress.FirstAddress.ColumnNumber,
                                 u.RangeAddress.LastAddress.RowNumber, u.RangeAddress.LastAddress.ColumnNumber)
            End Get
        End Property

        Public ReadOnly Property Sort As Sort
            Get
                Return SortState
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return New PageSetup(Ws)
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(Me)
            End Get
        End Property

        ''' <summary>Stored in the file (no password; formatting cells, columns and rows allowed), never enforced.</summary>
        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing,
                           Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing,
                           Optional AllowFormattingCells As Object = Nothing, Optional AllowFormattingColumns As Object = Nothing,
                           Optional AllowFormattingRows As Object = Nothing, Optional AllowInsertingColumns As Object = Nothing,
                           Optional AllowInsertingRows As Object = Nothing, Optional AllowInsertingHyperlinks As Object = Nothing,
                           Optional AllowDeletingColumns As Object = Nothing, Optional AllowDeletingRows As Object = Nothing,
                           Optional AllowSorting As Object = Nothing, Optional AllowFiltering As Object = Nothing,
                           Optional AllowUsingPivotTables As Object = Nothing)
            Unprotect(Password)
            ' Only the three formatting Allow arguments reach the protection here; Excel also
            ' honors the inserting, deleting, sorting, filtering and pivot table ones, and it
            ' applies the password.
            Dim p As IXLSheetProtection = Ws.Protect()
            If IsTrue(AllowFormattingCells) Then p.AllowElement(XLSheetProtectionElements.FormatCells)
            If IsTrue(AllowFormattingColumns) Then p.AllowElement(XLSheetProtectionElements.FormatColumns)
            If IsTrue(AllowFormattingRows) Then p.AllowElement(XLSheetProtectionElements.FormatRows)
        End Sub

        Private Shared Function IsTrue(v As Object) As Boolean
            Return v IsNot Nothing AndAlso CBool(v)
        End Function

        ''' <summary>Clears protection (one set by a password elsewhere needs that password).</summary>
        Public Sub Unprotect(Optional Password As Object = Nothing)
            If Not Ws.Protection.IsProtected Then Return
            Try
                Ws.Unprotect()
            Catch When Password IsNot Nothing
                Ws.Unprotect(CStr(Password))
            End Try
        End Sub

        ''' <summary>Copies the sheet before Before or after After (in that sheet's book); "Name (2)" on a clash.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim target As Worksheet = CType(If(Before, After), Worksheet)
            Dim toBook As _Workbook
            Dim pos As Integer
            If target Is Nothing Then
                toBook = Book.App.Workbooks.Add()
                pos = 1
            Else
                toBook = target.Book
                pos = target.Ws.Position + If(Before Is Nothing, 1, 0)
            End If
            Dim newName As String = Ws.Name, n As Integer = 1
            Do While toBook.Xl.Worksheets.Contains(newName)
                n += 1
                Dim suffix As String = " (" & n & ")"
                newName = Left(Ws.Name, 31 - suffix.Length) & suffix
            Loop
            Dim copy As IXLWorksheet = Ws.CopyTo(toBook.Xl, newName, pos)
            copy.Visibility = Ws.Visibility
            copy.Protection.CopyFrom(Ws.Protection)
            Dim w As Worksheet = toBook.Wrap(copy)
            For Each s As Shape In ShapeList
                ' A copied shape gets only its name; its text, fill and other settings start
                ' empty, whereas Excel copies each shape whole.
                w.ShapeList.Add(New Shape(w, s.Name))
            Next
            If target Is Nothing Then toBook.Xl.Worksheets.Delete("Sheet1")
            toBook.ActiveWs = copy
        End Sub

        ''' <summary>Removes the sheet without prompting.</summary>
        Public Sub Delete()
            Book.Forget(Ws)
            Ws.Delete()
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class Worksheet
        Inherits _Worksheet
        Friend Sub New(book As _Workbook, ws As IXLWorksheet)
            MyBase.New(book, ws)
        End Sub
    End Class

    ''' <summary>PrintArea and CenterHeader.</summary>
    Public Class PageSetup
        Private ReadOnly Ws As IXLWorksheet

        Friend Sub New(ws As IXLWorksheet)
            Me.Ws = ws
        End Sub

        ''' <summary>
        ''' The print area can only be set here, while Excel's PrintArea can also be read back.
        ''' </summary>
        Public WriteOnly Property PrintArea As String
            Set(value As String)
                Ws.PageSetup.PrintAreas.Clear()
                If value <> "" Then Ws.PageSetup.PrintAreas.Add(value)
            End Set
        End Property

        Public WriteOnly Property CenterHeader As String
            Set(value As String)
                Ws.PageSetup.Header.Center.Clear()
                Ws.PageSetup.Header.Center.AddText(value)
            End Set
        End Property
    End Class

    ''' <summary>The sheet's sort keys and block; Apply reorders the rows.</summary>
    Public Class Sort
        Private ReadOnly Sheet As Worksheet
        Friend ReadOnly Keys As New List(Of Integer)
        Friend Block As ExcelApi.Range
        Private ReadOnly Fields As SortFields

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
            Fields = New SortFields(Me)
        End Sub

        Public ReadOnly Property SortFields As SortFields
            Get
                Return Fields
            End Get
        End Property

        Public Sub SetRange(Rng As Range)
            Block = Rng
        End Sub

        Public Property Header As XlYesNoGuess = XlYesNoGuess.xlNo
        Public Property MatchCase As Boolean
        Public Property Orientation As Enums.XlSortOrientation = Enums.XlSortOrientation.xlSortColumns
        Public Property SortMethod As XlSortMethod = XlSortMethod.xlPinYin

        ''' <summary>Stable ascending sort of the block's rows by the keys (see Range.SortRows).</summary>
        Public Sub Apply()
            ' Header, MatchCase, Orientation and SortMethod are never consulted, and every key
            ' sorts ascending, while Excel honors them all (with Header xlYes, Excel keeps the
            ' first row in place).
            Block.SortRows(Keys)
        End Sub
    End Class

    Public Class SortFields
        Private ReadOnly Owner As Sort

        Friend Sub New(owner As Sort)
            Me.Owner = owner
        End Sub

        Public Sub Clear()
            Owner.Keys.Clear()
        End Sub

        ''' <summary>Adds the key column of Key; the first key added is the primary one.</summary>
        Public Function Add(Key As Range, Optional SortOn As Object = Nothing, Optional Order As Object = Nothing,
                            Optional CustomOrder As Object = Nothing, Optional DataOption As Object = Nothing) As SortField
            ' Order, SortOn, CustomOrder and DataOption are dropped, so a descending key still
            ' sorts ascending, unlike in Excel.
            Owner.Keys.Add(Key.Column)
            Return New SortField()
        End Function
    End Class

    Public Class SortField
        Public Sub Dispose()
        End Sub
    End Class

    ''' <summary>Shapes are kept in memory per sheet (ClosedXML drops drawings); they are not saved.</summary>
    Public Class Shapes
        Private ReadOnly Sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Sheet.ShapeList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Shape
            Get
                If TypeOf Index Is String Then Return Sheet.ShapeList.First(Function(s) s.Name = CStr(Index))
                Return Sheet.ShapeList(CInt(Index) - 1)
            End Get
        End Property

        Public Function AddTextbox(Orientation As MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            ' The position and size arguments are ignored here, while Excel places the box at
            ' those points.
            Dim s As New Shape(Sheet, "TextBox " & (Sheet.ShapeList.Count + 1))
            Sheet.ShapeList.Add(s)
            Return s
        End Function
    End Class

    Public Class Shape
        Private ReadOnly Sheet As Worksheet
        Public Property Name As String
        Public ReadOnly Property TextFrame As New TextFrame
        Public ReadOnly Property TextFrame2 As New TextFrame2
        Public ReadOnly Property Fill As New FillFormat
        Public ReadOnly Property ControlFormat As New ControlFormat

        Friend Sub New(sheet As Worksheet, name As String)
            Me.Sheet = sheet : Me.Name = name
        End Sub

        Public Sub Delete()
            Sheet.ShapeList.Remove(Me)
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class TextFrame
        Private ReadOnly Chars As New Characters
        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            ' Start and Length are ignored and every call returns the same object, so its Text is
            ' the whole text of the frame, whereas Excel returns just the requested characters.
            Return Chars
        End Function
        Public Property AutoSize As Boolean
    End Class

    Public Class Characters
        Public Property Text As String
    End Class

    Public Class TextFrame2
        Public ReadOnly Property TextRange As New TextRange2
        Public Property WordWrap As MsoTriState
    End Class

    Public Class TextRange2
        Public ReadOnly Property Font As New Font2
    End Class

    Public Class Font2
        Public Property NameFarEast As String
    End Class

    Public Class FillFormat
        Public Property Visible As MsoTriState
        Public ReadOnly Property ForeColor As New ColorFormat
        Public Property Transparency As Single
        ''' <summary>
        ''' The empty body leaves the fill unchanged, while Excel turns it into a solid fill.
        ''' </summary>
        Public Sub Solid()
        End Sub
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class ControlFormat
        Public Property PrintObject As Boolean
    End Class

End Namespace
