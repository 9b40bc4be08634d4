' Stand-in for NetOffice and Excel, built on ClosedXML: the Excel and Office enums the program uses (Excel's values).
Namespace NetOffice.ExcelApi.Enums
    Public Enum XlSheetVisibility : xlSheetVisible = -1 : xlSheetHidden = 0 : xlSheetVeryHidden = 2 : End Enum
    Public Enum XlHAlign : xlHAlignCenter = -4108 : xlHAlignLeft = -4131 : xlHAlignRight = -4152 : xlHAlignGeneral = 1 : End Enum
    Public Enum XlBordersIndex
        xlDiagonalDown = 5 : xlDiagonalUp = 6 : xlEdgeLeft = 7 : xlEdgeTop = 8 : xlEdgeBottom = 9 : xlEdgeRight = 10
        xlInsideVertical = 11 : xlInsideHorizontal = 12
    End Enum
    Public Enum XlBorderWeight : xlHairline = 1 : xlThin = 2 : xlMedium = -4138 : xlThick = 4 : End Enum
    Public Enum XlLineStyle : xlContinuous = 1 : xlLineStyleNone = -4142 : End Enum
    Public Enum XlColorIndex : xlColorIndexNone = -4142 : xlColorIndexAutomatic = -4105 : End Enum
    Public Enum XlFormatConditionType : xlCellValue = 1 : xlExpression = 2 : End Enum
    Public Enum XlFormatConditionOperator : xlBetween = 1 : xlNotBetween = 2 : xlEqual = 3 : xlNotEqual = 4 : End Enum
    Public Enum XlThemeColor : xlThemeColorDark1 = 1 : xlThemeColorLight1 = 2 : End Enum
    Public Enum XlYesNoGuess : xlGuess = 0 : xlYes = 1 : xlNo = 2 : End Enum
    Public Enum XlSortOrientation : xlSortColumns = 1 : xlSortRows = 2 : End Enum
    Public Enum XlSortMethod : xlPinYin = 1 : xlStroke = 2 : End Enum
    Public Enum XlDVType : xlValidateInputOnly = 0 : xlValidateWholeNumber = 1 : xlValidateDecimal = 2 : xlValidateList = 3 : End Enum
    Public Enum XlDVAlertStyle : xlValidAlertStop = 1 : xlValidAlertWarning = 2 : xlValidAlertInformation = 3 : End Enum
    Public Enum XlWBATemplate : xlWBATWorksheet = -4167 : xlWBATChart = -4109 : End Enum
    Public Enum XlCutCopyMode : xlCopy = 1 : xlCut = 2 : End Enum
    Public Enum XlPasteType : xlPasteAll = -4104 : xlPasteFormats = -4122 : xlPasteValues = -4163 : End Enum
    Public Enum XlPivotTableSourceType : xlDatabase = 1 : End Enum
    Public Enum XlPivotFieldOrientation : xlHidden = 0 : xlRowField = 1 : xlColumnField = 2 : xlPageField = 3 : xlDataField = 4 : End Enum
    Public Enum XlConsolidationFunction : xlSum = -4157 : xlCount = -4112 : End Enum
    Public Enum XlCalculation : xlCalculationManual = -4135 : xlCalculationAutomatic = -4105 : xlCalculationSemiautomatic = 2 : End Enum
End Namespace

Namespace NetOffice.OfficeApi.Enums
    Public Enum MsoTextOrientation : msoTextOrientationHorizontal = 1 : End Enum
    Public Enum MsoTriState : msoTrue = -1 : msoFalse = 0 : End Enum
End Namespace
