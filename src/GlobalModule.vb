Imports NetOffice.ExcelApi

''' <summary>
''' The globals shared by every menu, form and event class.
''' </summary>
Friend Module GlobalModule

    ' Excel and the cash-book workbook
    Friend MyApp As NetOffice.ExcelApi.Application
    ''' <summary>
    ''' Every sheet the shown code uses is fetched from this workbook by one of the name constants
    ''' below, and each fetched sheet is disposed after use.
    ''' </summary>
    Friend MyBook As Workbook

    ' Sheet names
    Friend Const WshtAccount As String = "出納帳"
    Friend Const WshtMaster As String = "マスター"
    Friend Const WshtNewMaster As String = "新マスター"
    Friend Const WshtReplaceMaster As String = "マスター更新"
    Friend Const RepReportCover As String = "会計報告書表紙"
    Friend Const RepMonthlyAct As String = "月別収支集計"
    Friend Const SetRepMonthlyAct As String = "月別収支集計設定"
    Friend Const RepMonthlyRst As String = "月別収支報告書"
    Friend Const SetRepMonthlyRst As String = "月別収支報告書設定"
    Friend Const TplRepMonthlyRst As String = "雛形_月別収支報告書"
    Friend Const RepInterimRst As String = "中間決算報告書"
    Friend Const SetRepInterimRst As String = "中間決算報告書設定"
    Friend Const TplRepInterimRst As String = "雛形_中間決算報告書"
    Friend Const RepAnnualRst As String = "年度決算報告書"
    Friend Const SetRepAnnualRst As String = "年度決算報告書設定"
    Friend Const TplRepAnnualRst As String = "雛形_年度決算報告書"
    Friend Const TplCashBank As String = "雛形_出納帳"
    Friend Const TplAccount As String = "雛形_科目別出納帳"

    Friend Const FontName As String = "游ゴシック"

    ' Ledger header (row 3 of the ledger sheet)
    Friend FYearStDate As Date
    Friend AcctSt As Integer
    ''' <summary>
    ''' The number of ledger entries. The report code reads rows 2 to AcctCur of the ledger range
    ''' and leaves out row 1, which is the opening row.
    ''' </summary>
    Friend AcctCur As Integer
    Friend DepositSlipSt As Integer
    Friend DepositSlipCur As Integer
    Friend PaymentSlipSt As Integer
    Friend PaymentSlipCur As Integer
    Friend TransferSlipSt As Integer
    Friend TransferSlipCur As Integer

    Friend SelectedRow As Integer
    Friend InactiveRed As Integer
    ''' <summary>
    ''' Set to 1 only when SetAccount read all three master sections. The bank form's captions and
    ''' the code dialogs' controls are built only in that case.
    ''' </summary>
    Friend MasterExistence As Integer
    Friend TempConvert As Boolean
    Friend TempMaster As Boolean
    Friend LicenseOK As Boolean

    ' Master data
    Friend Structure ItemData
        Dim ItemName As String
        Dim ItemCode As Integer
        Dim ItemBudget As Long
    End Structure

    Friend Structure AccountData
        Dim AcctName As String
        Dim AcctCode As Integer
        Dim AcctBudget As Long
        ''' <summary>
        ''' The number of sub-items. ReadSection sizes AcctItem with AcctNum - 1, so an account
        ''' without items gets an empty array. Specials never read this value and keep 0.
        ''' </summary>
        Dim AcctNum As Integer
        Dim AcctItem() As ItemData
    End Structure

    ''' <summary>
    ''' Special positions 1 and 2 are the cash-bank transfers. SetRowData opens the transfer form
    ''' for them.
    ''' </summary>
    Friend Const AcctNumBank As Integer = 2
    Friend AccountSpecial() As AccountData
    Friend AccountRevenue() As AccountData
    Friend AccountExpenditure() As AccountData
    ''' <summary>
    ''' Position codes follow the specials. With 5 specials and 4 revenue accounts, revenue 0 is
    ''' position 5 and expense 0 is position 9.
    ''' </summary>
    Friend AcctNumSpecial As Integer
    Friend AcctNumRevenue As Integer
    Friend AcctNumExpenditure As Integer
    Friend NameAcctSpecial As String

    Friend Structure FiscalYearProperty
        Dim StDate As Date
        Dim EdDate As Date
        Dim SlipDep As Integer
        Dim SlipPay As Integer
        Dim SlipTrn As Integer
        Dim CFCash As Long
        Dim CFBank As Long
    End Structure

    Friend NewFiscalYearProperty As FiscalYearProperty

    ' Rows of the report sheets (the same on RepMonthlyAct and the three Rst sheets)
    Friend RstOrg As Integer
    Friend RedAft As Integer
    Friend EstAft As Integer
    Friend EedAft As Integer
    Friend DifAft As Integer

    ' Forms and the event objects bound to their buttons
    Friend InstMenuMain As MenuOfAccountSheetForm
    Friend InstMenuNewM As MenuOfMasterSheet1Form
    Friend InstMenuCnvM As MenuOfMasterSheet2Form
    ''' <summary>
    ''' InitData creates these forms anew on each run.
    ''' </summary>
    Friend InstFormAcct As AccountForm
    Friend InstFormBank As BankForm
    Friend InstFormReveCode As RevenueCodeForm
    Friend InstFormExpeCode As ExpenditureCodeForm
    Friend MButtonEventCollection As Collection
    Friend NewMButtonEventCollection As Collection
    Friend CnvMButtonEventCollection As Collection

End Module
