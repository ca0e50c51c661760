// Stand-in for Excel's enumerations (Microsoft.Office.Interop.Excel): only the members the add-in
// names, with the values its own constants (AddinModule.vb) give them.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlMousePointer { xlDefault = -4143, xlWait = 2 }
    public enum XlEnableCancelKey { xlDisabled = 0, xlInterrupt = 1, xlErrorHandler = 2 }
    public enum XlReferenceStyle { xlA1 = 1 }
    public enum XlPasteType { xlPasteValues = -4163 }
    public enum XlBordersIndex { xlEdgeLeft = 7, xlEdgeTop = 8, xlEdgeBottom = 9, xlEdgeRight = 10, xlInsideVertical = 11, xlInsideHorizontal = 12 }
    public enum XlBorderWeight { xlMedium = -4138 }
    public enum XlLineStyle { xlLineStyleNone = -4142 }
    public enum Constants { xlNone = -4142 }
    public enum XlUnderlineStyle { xlUnderlineStyleNone = -4142 }
    public enum XlColorIndex { xlColorIndexAutomatic = -4105 }
    public enum XlHAlign { xlHAlignCenter = -4108, xlHAlignRight = -4152 }
    public enum XlVAlign { xlVAlignCenter = -4108 }
}
