''' <summary>
''' What the Save .res dialog shows and the user chooses there.
''' </summary>
Public Class SaveResViewModel
    Public Property FileName As String
    Public Property SaveOption As ExcelResxRibbon.enumSaveOptions
    Public ReadOnly Property Cultures As New List(Of CultureEx)

    Public Sub AddLanguage(ByVal LocaleId As UInt32, ByVal IsSelected As Boolean, ByVal Column As Integer)
        Cultures.Add(New CultureEx With {.LocaleId = LocaleId, .IsSelected = IsSelected, .Column = Column})
    End Sub
End Class
