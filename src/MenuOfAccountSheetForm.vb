''' <summary>
''' The main menu beside the Excel window. Each button is bound once to an event object that
''' reads its action from the button name; the objects are kept in MButtonEventCollection.
''' </summary>
Friend Class MenuOfAccountSheetForm
    Friend Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ' The menu stands at the top right of the screen, beside the Excel window.
        With Screen.PrimaryScreen.WorkingArea
            Me.Location = New Point(.Right - Me.Width - 8, .Top + 8)
        End With

        MButtonEventCollection = New Collection
        ' Button1..5: add revenue, add expense, add transfer, modify, cancel.
        For Each btn As Button In New Button() {Button1, Button2, Button3, Button4, Button5}
            Dim acctEvent As New ButtonOfAccountHandlingEvent
            acctEvent.Control = btn
            MButtonEventCollection.Add(acctEvent)
        Next
        Dim reportEvent As New ButtonOfReportEvent
        reportEvent.Control = Button6
        MButtonEventCollection.Add(reportEvent)
        ' Button7 and 8: master setup and master change.
        For Each btn As Button In New Button() {Button7, Button8}
            Dim masterEvent As New ButtonOfMasterHandlingEvent
            masterEvent.Control = btn
            MButtonEventCollection.Add(masterEvent)
        Next
        Dim removalEvent As New ButtonOfRowRemovalEvent
        removalEvent.Control = Button9
        MButtonEventCollection.Add(removalEvent)

    End Sub
End Class
