' Stand-in for NetOffice and Excel, built on ClosedXML: the Excel and Office enums the program uses (Excel's values).
Namespace NetOffice.ExcelApi.Enums
    ''' <summary>
    ''' Each enum declares only a few members, with Excel's values. The real enums have more
    ''' members, such as xlSheetHidden.
    ''' </summary>
    Public Enum XlSheetVisibility : xlSheetVisible = -1 : xlSheetVeryHidden = 2 : End Enum
    Public Enum XlHAlign : xlHAlignCenter = -4108 : xlHAlignLeft = -4131 : End Enum
    Public Enum XlBordersIndex : xlEdgeLeft = 7 : xlEdgeTop = 8 : xlEdgeBottom = 9 : xlEdgeRight = 10 : xlInsideHorizontal = 12 : End Enum
    Public Enum XlBorderWeight : xlThin = 2 : xlMedium = -4138 : End Enum
    Public Enum XlLineStyle : xlContinuous = 1 : xlLineStyleNone = -4142 : End Enum
    Public Enum XlColorIndex : xlColorIndexNone = -4142 : End Enum
    Public Enum XlFormatConditionType : xlCellValue = 1 : End Enum
    Public Enum XlFormatConditionOperator : xlBetween = 1 : xlEqual = 3 : End Enum
    Public Enum XlThemeColor : xlThemeColorDark1 = 1 : End Enum
    Public Enum XlYesNoGuess : xlNo = 2 : End Enum
    Public Enum XlSortOrientation : xlSortColumns = 1 : End Enum
    Public Enum XlSortMethod : xlPinYin = 1 : End Enum
    Public Enum XlDVType : xlValidateList = 3 : End Enum
    Public Enum XlDVAlertStyle : xlValidAlertWarning = 2 : End Enum
    Public Enum XlWBATemplate : xlWBATWorksheet = -4167 : End Enum
    Public Enum XlCutCopyMode : xlCopy = 1 : End Enum     ' only the type is named (CType(0, XlCutCopyMode)); VB needs a member
    Public Enum XlPasteType : xlPasteFormats = -4122 : End Enum
    Public Enum XlPivotTableSourceType : xlDatabase = 1 : End Enum
    Public Enum XlPivotFieldOrientation : xlRowField = 1 : xlColumnField = 2 : xlDataField = 4 : End Enum
    Public Enum XlConsolidationFunction : xlSum = -4157 : End Enum
    Public Enum XlCalculation : xlCalculationManual = -4135 : xlCalculationAutomatic = -4105 : End Enum
End Namespace

Namespace NetOffice.OfficeApi.Enums
    Public Enum MsoTextOrientation : msoTextOrientationHorizontal = 1 : End Enum
    Public Enum MsoTriState : msoTrue = -1 : End Enum
End Namespace
