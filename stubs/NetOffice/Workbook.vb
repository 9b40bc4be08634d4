' Stand-in for NetOffice and Excel, built on ClosedXML: a workbook and its sheet collection.
Imports ClosedXML.Excel

Namespace NetOffice.ExcelApi

    Partial Public Class _Application
        Friend Function AddBook(book As Workbook) As Workbook
            Books.Add(book)
            ActiveBook = book
            Return book
        End Function
    End Class

    Public Class _Workbook
        Friend Shared NewCount As Integer
        Friend ReadOnly App As _Application
        Friend ReadOnly Xl As XLWorkbook
        Friend FilePath As String           ' full path of the file, Nothing until saved
        Private ReadOnly NewName As String  ' "Book1" while unsaved
        Private ReadOnly Wrappers As New Dictionary(Of IXLWorksheet, Worksheet)
        Friend ActiveWs As IXLWorksheet

        Friend Sub New(app As _Application, xl As XLWorkbook, path As String, newName As String)
            Me.App = app : Me.Xl = xl : FilePath = path : Me.NewName = newName
        End Sub

        ''' <summary>The one wrapper of a ClosedXML sheet: it holds the sheet's selection, sort keys and shapes.</summary>
        Friend Function Wrap(ws As IXLWorksheet) As Worksheet
            SyncLock Wrappers
                Dim w As Worksheet = Nothing
                If Not Wrappers.TryGetValue(ws, w) Then
                    w = New Worksheet(Me, ws)
                    Wrappers(ws) = w
                End If
                Return w
            End SyncLock
        End Function

        Friend Sub Forget(ws As IXLWorksheet)
            SyncLock Wrappers
                Wrappers.Remove(ws)
            End SyncLock
            If ActiveWs Is ws Then ActiveWs = Nothing
        End Sub

        ''' <summary>The active sheet: the last activated one, else the first visible one.</summary>
        Friend ReadOnly Property ActiveWorksheet As Worksheet
            Get
                If ActiveWs Is Nothing OrElse Not Xl.Worksheets.Contains(ActiveWs.Name) Then
                    ActiveWs = Xl.Worksheets.FirstOrDefault(Function(w) w.Visibility = XLWorksheetVisibility.Visible)
                    If ActiveWs Is Nothing Then ActiveWs = Xl.Worksheets.FirstOrDefault()
                End If
                Return If(ActiveWs Is Nothing, Nothing, Wrap(ActiveWs))
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        ''' <summary>File name with extension ("Book1" while unsaved).</summary>
        Public ReadOnly Property Name As String
            Get
                Return If(FilePath Is Nothing, NewName, IO.Path.GetFileName(FilePath))
            End Get
        End Property

        ''' <summary>Folder of the file without a trailing separator ("" while unsaved).</summary>
        Public ReadOnly Property Path As String
            Get
                Return If(FilePath Is Nothing, "", IO.Path.GetDirectoryName(FilePath))
            End Get
        End Property

        ''' <summary>A path as the program builds it ("\" separators) made usable here.</summary>
        Friend Shared Function LocalPath(p As String) As String
            Return If(IO.Path.DirectorySeparatorChar = "/"c, p.Replace("\"c, "/"c), p)
        End Function

        ''' <summary>Writes the book (overwriting silently); Name and Path then refer to the new file.</summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                          Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing,
                          Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing,
                          Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing)
            Dim p As String = IO.Path.GetFullPath(LocalPath(CStr(Filename)))
            If IO.Path.GetExtension(p) = "" Then p &= ".xlsx"
            Xl.FullCalculationOnLoad = True
            Xl.SaveAs(p, New SaveOptions With {.EvaluateFormulasBeforeSaving = False, .ValidatePackage = False})
            FilePath = p
        End Sub

        Public Sub Save()
            SaveAs(If(FilePath, IO.Path.Combine(Environment.CurrentDirectory, NewName & ".xlsx")))
        End Sub

        ''' <summary>Removes the book from the open books, saving first only when SaveChanges is True.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then
                If Filename IsNot Nothing Then SaveAs(Filename) Else Save()
            End If
            App.Books.Remove(CType(Me, Workbook))
            If App.ActiveBook Is Me Then App.ActiveBook = App.Books.LastOrDefault()
        End Sub

        Public ReadOnly Property Styles As Styles
            Get
                Return New Styles()
            End Get
        End Property

        Public Function PivotCaches() As PivotCaches
            Return New PivotCaches()
        End Function

        ''' <summary>Stored in the file (without password), not enforced.</summary>
        Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
            Unprotect(Password)
            Xl.Protect()
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            If Not Xl.IsProtected Then Return
            Try
                Xl.Unprotect()
            Catch When Password IsNot Nothing
                Xl.Unprotect(CStr(Password))
            End Try
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class Workbook
        Inherits _Workbook
        Friend Sub New(app As _Application, xl As XLWorkbook, path As String, newName As String)
            MyBase.New(app, xl, path, newName)
        End Sub
    End Class

    ''' <summary>The sheets of a book in tab order (hidden ones included).</summary>
    Public Class Sheets
        Private ReadOnly Book As _Workbook

        Friend Sub New(book As _Workbook)
            Me.Book = book
        End Sub

        ''' <summary>By name (case-insensitive) or 1-based position; throws when missing.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Dim ws As IXLWorksheet = Nothing
                If TypeOf Index Is String Then
                    If Not Book.Xl.Worksheets.TryGetWorksheet(CStr(Index), ws) Then Throw New ArgumentException("No sheet " & CStr(Index))
                Else
                    ws = Book.Xl.Worksheets.Worksheet(CInt(Index))
                End If
                Return Book.Wrap(ws)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Book.Xl.Worksheets.Count
            End Get
        End Property

        ''' <summary>A new empty sheet named SheetN after After.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing,
                            Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            Dim pos As Integer = CType(After, Worksheet).Ws.Position + 1
            Dim n As Integer = Book.Xl.Worksheets.Count
            Dim name As String
            Do
                n += 1
                name = "Sheet" & n
            Loop While Book.Xl.Worksheets.Contains(name)
            Dim ws As IXLWorksheet = Book.Xl.Worksheets.Add(name, pos)
            Book.ActiveWs = ws
            Return Book.Wrap(ws)
        End Function
    End Class

End Namespace
