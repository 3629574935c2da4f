Public Class ThisAddIn

    ''' <summary>
    ''' The ribbons that the host shows for this add-in.
    ''' </summary>
    Protected Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.RibbonBase()
        Return New Microsoft.Office.Tools.Ribbon.RibbonBase() {New ExcelResxRibbon()}
    End Function

End Class
