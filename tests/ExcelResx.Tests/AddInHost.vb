''' <summary>
''' The add-in set up as the stand-in host does, with a temporary folder for the test's files.
''' </summary>
Public Class AddInHost
    Implements IDisposable

    Public ReadOnly Application As New Excel.Application
    Public ReadOnly Ribbon As ExcelResx.ExcelResxRibbon
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())

    Public Sub New()
        Dim Services As New System.ComponentModel.Design.ServiceContainer
        Services.AddService(GetType(Excel.Application), Application)
        Ribbon = New ExcelResx.ThisAddIn(New Microsoft.Office.Tools.Excel.ApplicationFactory, Services).Start().OfType(Of ExcelResx.ExcelResxRibbon).Single()
        IO.Directory.CreateDirectory(Folder)
    End Sub

    Public ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return Application.ActiveWorkbook.ActiveSheet
        End Get
    End Property

    ''' <summary>
    ''' Writes a file of the test's folder and gives its path.
    ''' </summary>
    Public Function WriteFile(ByVal Name As String, ByVal Content As String) As String
        Dim Path = IO.Path.Combine(Folder, Name)
        IO.File.WriteAllText(Path, Content)
        Return Path
    End Function

    ''' <summary>
    ''' Calls a Private worker of the ribbon, as its button's handler does.
    ''' </summary>
    Public Sub Invoke(ByVal Worker As String, ParamArray Args() As Object)
        GetType(ExcelResx.ExcelResxRibbon).GetMethod(Worker, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ribbon, Args)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Folder, True)
    End Sub
End Class
