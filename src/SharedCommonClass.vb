Imports かんたん出納帳
Imports NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums

Namespace Global.CommonModule

    ''' <summary>
    ''' Helpers shared by the menus, forms and event classes: messages, protection, speed-up,
    ''' copies within the workbook and small conversions.
    ''' </summary>
    Friend Class SharedCommonClass

        ' One password protects the workbook structure and every sheet.
        Private Const PassWord As String = "kantan"

        ''' <summary>
        ''' True while Excel is editing a cell. The callers then return at once, because Excel
        ''' accepts no change from outside in that state.
        ''' </summary>
        Friend Shared Function CheckIfCellEdited() As Boolean
            Return Not MyApp.Ready
        End Function

        ''' <summary>
        ''' Shows a message box. MsgBoxStyle values passed by some callers equal the
        ''' MessageBoxButtons and MessageBoxIcon values (OkOnly = OK = 0, YesNo = 4, Exclamation
        ''' = 48), and DialogResult.Yes and No equal vbYes and vbNo (6 and 7).
        ''' </summary>
        Friend Shared Function MessageOut(ByVal prompt As String, ByVal buttons As MessageBoxButtons,
                                          ByVal title As String, ByVal icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(prompt, title, buttons, icon)
        End Function

        ''' <summary>
        ''' True for an empty cell value: Nothing, DBNull, or text that is empty or only spaces
        ''' (the "'" written into column 8 reads back as empty text).
        ''' </summary>
        Friend Shared Function CheckIfBlank(ByVal value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return True
            Return Trim(CStr(value)) = ""
        End Function

        Friend Shared Sub UnprotectMyBook()
            MyBook.Unprotect(PassWord)
        End Sub

        Friend Shared Sub ProtectMyBook()
            ' Structure only: sheets cannot be added, renamed or deleted by hand.
            MyBook.Protect(PassWord, True)
        End Sub

        Friend Shared Sub UnprotectSheet(ByVal sheetName As String)
            Dim ws As Worksheet = MyBook.Sheets(sheetName)
            ws.Unprotect(PassWord)
            ws.Dispose()
        End Sub

        ''' <summary>
        ''' Protects the sheet against the user only (UserInterfaceOnly), so the code may still
        ''' write into it.
        ''' </summary>
        Friend Shared Sub ProtectSheet(ByVal sheetName As String)
            Dim ws As Worksheet = MyBook.Sheets(sheetName)
            ws.Protect(PassWord, Nothing, Nothing, Nothing, True)
            ws.Dispose()
        End Sub

        Friend Shared Sub StartSpeedup()
            MyApp.ScreenUpdating = False
            MyApp.EnableEvents = False
            MyApp.Calculation = XlCalculation.xlCalculationManual
        End Sub

        Friend Shared Sub EndSpeedup()
            MyApp.Calculation = XlCalculation.xlCalculationAutomatic
            MyApp.EnableEvents = True
            MyApp.ScreenUpdating = True
        End Sub

        ''' <summary>
        ''' Copies values, formulas and formats of src to the place anchored at the top-left
        ''' cell of dst. Source and destination may overlap: the source is read in full first,
        ''' as with Excel's clipboard.
        ''' </summary>
        Friend Shared Sub CopyRangeTask(ByVal src As Range, ByVal dst As Range)
            src.Copy(dst)
            MyApp.CutCopyMode = CType(0, XlCutCopyMode)
        End Sub

        ''' <summary>
        ''' Replaces every cell of one sheet of MyBook with the cells of another, formats
        ''' included.
        ''' </summary>
        Friend Shared Sub CopyCellsAll(ByVal fromSheetName As String, ByVal toSheetName As String)
            Dim wsFrom As Worksheet = MyBook.Sheets(fromSheetName)
            Dim wsTo As Worksheet = MyBook.Sheets(toSheetName)
            wsTo.Cells.Clear()
            wsFrom.Cells.Copy(wsTo.Range("A1"))
            MyApp.CutCopyMode = CType(0, XlCutCopyMode)
            wsFrom.Dispose()
            wsTo.Dispose()
        End Sub

        ''' <summary>
        ''' Deletes shapes of a sheet: "All" deletes every shape; "d&amp;s" the drop-down and
        ''' spinner controls (named "Drop Down n" and "Spinner n" by Excel); any other kind the
        ''' shapes of that name. A name that is not there deletes nothing.
        ''' </summary>
        Friend Shared Sub DeleteAllShapes(ByVal sheet As Worksheet, ByVal kind As String)
            Dim shp As Shape
            ' Backwards, so a deletion does not move the shapes still to be visited.
            For i As Integer = sheet.Shapes.Count To 1 Step -1
                shp = sheet.Shapes.Item(i)
                If kind = "All" OrElse shp.Name = kind OrElse
                   (kind = "d&s" AndAlso (shp.Name Like "Drop Down*" OrElse shp.Name Like "Spinner*")) Then
                    shp.Delete()
                End If
                shp.Dispose()
            Next
        End Sub

        ''' <summary>
        ''' The column letters of a column number: 1 gives A, 16 gives P and 27 gives AA.
        ''' </summary>
        Friend Shared Function IntToAlphabet(ByVal col As Integer) As String
            Dim s As String = ""
            Do While col > 0
                s = Chr(Asc("A") + (col - 1) Mod 26) & s
                col = (col - 1) \ 26
            Loop
            Return s
        End Function

        ''' <summary>
        ''' Closes, without saving, an open workbook of that file name other than MyBook, so that
        ''' SaveAs can replace the file. True if one was open.
        ''' </summary>
        Friend Shared Function IsBookOpened(ByVal bookName As String) As Boolean
            Dim wb As Workbook
            For i As Integer = MyApp.Workbooks.Count To 1 Step -1
                wb = MyApp.Workbooks(i)
                If wb IsNot MyBook AndAlso String.Compare(wb.Name, bookName, True) = 0 Then
                    wb.Close(False)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Scales the fonts of a control's children by ratio, before the form's Scale, which
        ''' resizes the controls but not their fonts. Only fonts set on a control itself are
        ''' scaled: an inherited font is the parent's own Font object and follows the parent, so
        ''' scaling it too would shrink it twice.
        ''' </summary>
        Friend Shared Sub ResetFontSize(ByVal ctrl As Control, ByVal ratio As Single)
            Dim f As System.Drawing.Font
            For Each child As Control In ctrl.Controls
                f = child.Font
                If f IsNot ctrl.Font Then
                    child.Font = New System.Drawing.Font(f.FontFamily, f.Size * ratio, f.Style, f.Unit, f.GdiCharSet)
                End If
                ResetFontSize(child, ratio)
            Next
        End Sub

    End Class

End Namespace
