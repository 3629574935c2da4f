''' <summary>
''' Gives typed access to the add-in's ExcelResxRibbon instance held by the Office ribbon
''' collection, which the base class builds from the supplied RibbonFactory.
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend ReadOnly Property ExcelResxRibbon() As ExcelResxRibbon
        Get
            ' Looks the ribbon up by its type in the base collection.
            Return Me.GetRibbon(Of ExcelResxRibbon)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
