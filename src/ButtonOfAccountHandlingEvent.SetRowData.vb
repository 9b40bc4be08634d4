Imports NetOffice.ExcelApi

Partial Friend Class ButtonOfAccountHandlingEvent

    ''' <summary>
    ''' Reads ledger row i back into dataCur, the reverse of GetFormData and SetAcctSheet, so the
    ''' entry form opens with the row as it was entered. ValCntl(0) becomes the position code and
    ''' ValCntl(1) the sub-item index, both found from the code in column 19. chkSw returns the
    ''' form to open: 1 revenue, 2 expense, 3 transfer.
    ''' </summary>
    Private Sub SetRowData(ByVal i As Integer, ByRef dataCur As AccountRowData, ByRef chkSw As Integer)

        Dim wshtAcct As Worksheet
        Dim value As Object
        Dim k As Integer
        Dim r As Integer
        Dim j As Integer = 0
        Dim m As Integer = 0

        wshtAcct = MyBook.Sheets(WshtAccount)
        With wshtAcct
            For k = 0 To 3
                dataCur.ValItem(k) = "" & CStr(.Cells(i, 4 + k).Value)
            Next
            ' Column 8 may hold empty text and an unused amount or slip cell is empty, so only
            ' numbers are taken; the rest stays 0.
            For k = 0 To 3
                value = .Cells(i, 8 + k).Value
                If IsNumeric(value) Then dataCur.ValCash(k) = CLng(value)
            Next
            For k = 0 To 2
                value = .Cells(i, 15 + k).Value
                If IsNumeric(value) Then dataCur.ValSlip(k) = CInt(value)
            Next
            value = .Cells(i, 18).Value
            If TypeOf value Is Double Then value = Date.FromOADate(value)
            dataCur.ValDate = value
            dataCur.ValCode = CInt(.Cells(i, 19).Value)
            dataCur.ValRemk = "" & CStr(.Cells(i, 20).Value)
        End With
        wshtAcct.Dispose()
        dataCur.ValCntl(2) = Month(dataCur.ValDate)

        ' Codes are unique over the whole master, so the first hit is the account. An item code
        ' stands in the ledger for an account with sub-items; m is its combo index. Special 0
        ' (the carried-forward code) is not an entry and counts as not found.
        For k = 1 To AcctNumSpecial - 1
            If AccountSpecial(k).AcctCode = dataCur.ValCode Then j = k : Exit For
        Next
        If j = 0 Then
            For r = 0 To AcctNumRevenue - 1
                If FindCode(AccountRevenue(r), dataCur.ValCode, m) Then j = AcctNumSpecial + r : Exit For
            Next
        End If
        If j = 0 Then
            For r = 0 To AcctNumExpenditure - 1
                If FindCode(AccountExpenditure(r), dataCur.ValCode, m) Then j = AcctNumSpecial + AcctNumRevenue + r : Exit For
            Next
        End If
        dataCur.ValCntl(0) = j
        dataCur.ValCntl(1) = m

        ' ValCntl(3) tells InitReveForm/InitExpeForm which cash button reproduces the row: 3 for
        ' the specials 3 and 4 (CashButton3), 1 for cash columns, 2 for bank columns.
        If j >= 1 And j <= AcctNumBank Then
            chkSw = 3
        ElseIf j = 3 Or j = 4 Then
            chkSw = j - 2
            dataCur.ValCntl(3) = 3
            If j = 3 Then
                ' Special 3 is stored as a negative cash payment; the form shows it as the
                ' positive amount received, and GetFormData(3) stores it back as negative.
                dataCur.ValCash(0) = -dataCur.ValCash(2)
                dataCur.ValCash(2) = 0
            End If
        Else
            If j = 0 Then
                ' An unknown code opens the form as a new entry, on the side the amount is on.
                chkSw = If(dataCur.ValCash(0) <> 0 Or dataCur.ValCash(1) <> 0, 1, 2)
            ElseIf j < AcctNumSpecial + AcctNumRevenue Then
                chkSw = 1
            Else
                chkSw = 2
            End If
            If j <> 0 Then
                dataCur.ValCntl(3) = If(dataCur.ValCash(0) <> 0 Or dataCur.ValCash(2) <> 0, 1, 2)
            End If
        End If

    End Sub

    ''' <summary>
    ''' True if code is the account's code or one of its item codes; m is then the item index
    ''' (0 for the account's own code).
    ''' </summary>
    Private Function FindCode(ByRef acct As AccountData, ByVal code As Integer, ByRef m As Integer) As Boolean
        m = 0
        If acct.AcctCode = code Then Return True
        For m = 0 To acct.AcctNum - 1
            If acct.AcctItem(m).ItemCode = code Then Return True
        Next
        m = 0
        Return False
    End Function

End Class
