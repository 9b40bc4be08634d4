Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as a user does (Sub Main on a copy of the shipped workbook) on its own UI
''' thread, runs the test's steps on that thread, and answers the modal dialogs with a timer.
''' </summary>
Friend Module TestHelper

    Private mainThread As Thread
    Private uiThreadControl As Control     ' keeps its handle from the start, unlike a form
    Private answers As New Queue(Of Action(Of Form))
    Private answeredForm As Form
    Private waitedTicks As Integer
    Friend Unexpected As New List(Of String)
    Friend BookPath As String

    ''' Opens a fresh copy of the shipped workbook (or the same book again) through Sub Main and waits
    ''' for the main menu.
    Friend Sub StartProgram(Optional reopen As Boolean = False)
        StopProgram()
        If Not reopen Then
            Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "kantan-" & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(dir)
            BookPath = IO.Path.Combine(dir, "かんたん出納帳.xlsx")
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "かんたん出納帳.xlsx"), BookPath)
        End If
        answers.Clear()
        Unexpected.Clear()
        InstMenuMain = Nothing
        TempMaster = False
        TempConvert = False
        mainThread = New Thread(Sub()
                                    uiThreadControl = New Control()
                                    uiThreadControl.Handle.ToString()     ' reading Handle creates it on this thread
                                    Program.Main(New String() {BookPath})
                                End Sub)
        mainThread.SetApartmentState(ApartmentState.STA)
        mainThread.IsBackground = True
        mainThread.Start()
        Dim limit As Date = Now.AddSeconds(60)
        Do Until InstMenuMain IsNot Nothing AndAlso InstMenuMain.IsHandleCreated AndAlso InstMenuMain.Visible
            If Now > limit Then Throw New TimeoutException("main menu did not appear")
            Thread.Sleep(50)
        Loop
        OnUi(Sub()
                 Dim answerer As New System.Windows.Forms.Timer With {.Interval = 100}
                 AddHandler answerer.Tick, AddressOf AnswerDialog
                 answerer.Start()
             End Sub)
    End Sub

    Friend Sub StopProgram()
        If mainThread Is Nothing Then Return
        Try
            ' Sub Main's process would end here and take Excel's window with it.
            OnUi(Sub()
                     MyApp.Visible = False
                     InstMenuMain.Close()
                 End Sub)
        Catch
        End Try
        mainThread.Join(10000)
        mainThread = Nothing
    End Sub

    ''' Runs the step on the program's UI thread and hands back its exception. (Mono runs an Invoke on
    ''' the calling thread whenever its target has no handle at that moment, as a form can have none.)
    Friend Sub OnUi(action As Action)
        Dim err As Exception = Nothing
        uiThreadControl.Invoke(New MethodInvoker(Sub()
                                                     Try
                                                         action()
                                                     Catch ex As Exception
                                                         err = ex
                                                     End Try
                                                 End Sub))
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    ''' The dialogs that the next steps will open are answered in turn by these handlers.
    Friend Sub Answer(ParamArray handlers() As Action(Of Form))
        For Each h In handlers
            answers.Enqueue(h)
        Next
    End Sub

    ''' A dialog with no answer left, or one still open 3 seconds after its answer, is noted in
    ''' Unexpected and cancelled.
    Private Sub AnswerDialog(sender As Object, e As EventArgs)
        Dim top As Form = Nothing
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            If f.Visible AndAlso f.Modal Then top = f

        Next
        If top Is Nothing Then
            answeredForm = Nothing
            waitedTicks = 0
        ElseIf top IsNot answeredForm AndAlso answers.Count > 0 Then
            answeredForm = top
            waitedTicks = 0
            Dim handler As Action(Of Form) = answers.Dequeue()
            top.BeginInvoke(New MethodInvoker(Sub()
                                                  Try
                                                      handler(top)
                                                  Catch ex As Exception
                                                      Unexpected.Add(top.Text & ": " & ex.Message)
                                                  End Try
                                              End Sub))
        Else
            waitedTicks += 1
            If waitedTicks > 30 Then
                Unexpected.Add(top.Text & ": " & FormText(top))
                answeredForm = top
                waitedTicks = 0
                top.DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

    ''' All the texts shown on a dialog, to check a message.
    Friend Function FormText(c As Control) As String
        Dim s As String = c.Text
        For Each child As Control In c.Controls
            s &= " " & FormText(child)
        Next
        Return s
    End Function

    Friend Function Find(c As Control, name As String) As Control
        Return c.Controls.Find(name, True).FirstOrDefault()
    End Function

    ''' A handler that fills the named text boxes and checks the named buttons, then clicks OK.
    Friend Function Fill(ParamArray pairs() As String) As Action(Of Form)
        Return Sub(f)
                   For k As Integer = 0 To pairs.Length - 1 Step 2
                       Dim c As Control = Find(f, pairs(k))
                       If TypeOf c Is RadioButton Then
                           CType(c, RadioButton).Checked = (pairs(k + 1) = "True")
                       ElseIf TypeOf c Is CheckBox Then
                           CType(c, CheckBox).Checked = (pairs(k + 1) = "True")
                       ElseIf TypeOf c Is ComboBox AndAlso IsNumeric(pairs(k + 1)) Then
                           CType(c, ComboBox).SelectedIndex = CInt(pairs(k + 1))
                       Else
                           c.Text = pairs(k + 1)
                       End If
                   Next
                   Press(DialogResult.OK)(f)
               End Sub
    End Function

    ''' A handler that clicks the dialog's button that gives this result.
    Friend Function Press(result As DialogResult) As Action(Of Form)
        Return Sub(f)
                   Dim b As Button = Nothing
                   For Each c As Button In AllButtons(f)
                       If c.DialogResult = result OrElse c.Name = If(result = DialogResult.OK, "Accept", "Cancel") Then b = c : Exit For
                   Next
                   If b IsNot Nothing Then
                       b.PerformClick()
                   Else
                       f.DialogResult = result
                   End If
               End Sub
    End Function

    Private Function AllButtons(c As Control) As List(Of Button)
        Dim list As New List(Of Button)
        For Each child As Control In c.Controls
            If TypeOf child Is Button Then list.Add(CType(child, Button))
            list.AddRange(AllButtons(child))
        Next
        Return list
    End Function

    ''' Clicks a button of the main menu and waits until its work and its dialogs are done.
    Friend Sub Click(buttonName As String)
        [Step](Sub() CType(Find(InstMenuMain, buttonName), Button).PerformClick())
    End Sub

    ''' Runs a user's step on the UI thread; it fails when a dialog answered for it never appeared.
    Friend Sub [Step](action As Action)
        OnUi(action)
        answeredForm = Nothing
        Dim left As Integer = answers.Count
        answers.Clear()
        Assert.True(left = 0, left & " dialog answer(s) left unused: a dialog did not appear")
    End Sub

    ''' The value of a ledger cell, read through the stand-in.
    Friend Function Cell(sheetName As String, address As String) As Object
        Dim v As Object = Nothing
        OnUi(Sub() v = CType(MyBook.Sheets(sheetName), Worksheet).Range(address).Value)
        Return v
    End Function

    ''' Makes the cell the active cell, as a user's click in the sheet window does.
    Friend Sub SelectCell(sheetName As String, address As String)
        OnUi(Sub()
                 Dim ws As Worksheet = MyBook.Sheets(sheetName)
                 ws.Activate()
                 ws.Range(address).Select()
             End Sub)
    End Sub

End Module

''' Each test runs on its own start of the program, stopped when the test ends.
Public MustInherit Class ProgramTest
    Implements IDisposable

    Public Sub New()
        StartProgram()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        StopProgram()
    End Sub
End Class
