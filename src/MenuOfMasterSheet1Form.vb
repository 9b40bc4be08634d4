Friend Class MenuOfMasterSheet1Form
    Friend Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' The menu stands at the top right of the screen, where the main menu stands.
        With Screen.PrimaryScreen.WorkingArea
            Me.Location = New Point(.Right - Me.Width - 8, .Top + 8)
        End With

        ' Each button is bound once to its own event object, kept alive in the collection that
        ' the caller has just created. The event class dispatches on the button's caption.
        For Each aButton As Button In {Button1, Button2, Button3, Button4, Button5}
            Dim aEvent As New ButtonOfMasterSheet1Event
            aEvent.Control = aButton
            NewMButtonEventCollection.Add(aEvent)
        Next

    End Sub
End Class
