Imports かんたん出納帳

Namespace Global.CommonModule

    ''' <summary>
    ''' Showing and hiding of the dialogs and the three menu forms.
    ''' </summary>
    Friend Class SharedFormArrangementClass

        ''' <summary>
        ''' Ends a modal dialog by hiding it. The instance is kept, so the same form can be
        ''' shown again with its state.
        ''' </summary>
        Friend Shared Sub HideFormWithoutFlicker(ByVal frm As Form)
            frm.Hide()
        End Sub

        ''' <summary>
        ''' Shows the one menu that fits the state and hides the others: the conversion menu
        ''' while [マスター更新] is in use, the new-master menu while [新マスター] is in use,
        ''' otherwise the main menu. Forms not yet made or already disposed are skipped.
        ''' </summary>
        Friend Shared Sub ShowOrHideMenuForm()
            Dim menuShown As Form
            If TempConvert Then
                menuShown = InstMenuCnvM
            ElseIf TempMaster Then
                menuShown = InstMenuNewM
            Else
                menuShown = InstMenuMain
            End If
            For Each frm As Form In New Form() {InstMenuMain, InstMenuNewM, InstMenuCnvM}
                If frm IsNot Nothing AndAlso Not frm.IsDisposed Then
                    If frm Is menuShown Then
                        frm.Show()
                    Else
                        frm.Hide()
                    End If
                End If
            Next
        End Sub

    End Class

End Namespace
