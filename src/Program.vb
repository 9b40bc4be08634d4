''' <summary>
''' The start: Excel with the cash-book workbook, the master loaded, and the main menu beside
''' the Excel window until the user closes the menu.
''' </summary>
Friend Module Program

    <STAThread>
    Public Sub Main(ByVal args As String())
        Dim bookPath As String
        Application.EnableVisualStyles()

        MyApp = New NetOffice.ExcelApi.Application
        MyApp.Visible = True
        ' The book named on the command line, else the one beside the program.
        If args.Length > 0 Then
            bookPath = IO.Path.GetFullPath(args(0))
        Else
            bookPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "かんたん出納帳.xlsx")
        End If
        MyBook = MyApp.Workbooks.Open(bookPath)

        InitData()

        InstMenuMain = New MenuOfAccountSheetForm
        ShowOrHideMenuForm()
        ' The menu is modeless, so the Excel window stays usable. Hiding it (while a master menu
        ' is shown) keeps the loop running; closing it ends the program.
        Application.Run(InstMenuMain)
    End Sub

End Module
