''' <summary>
''' A language column of the sheet, offered for saving in the Save .res dialog.
''' </summary>
Public Class CultureEx
    Public Property LocaleId As UInt32
    Public Property IsSelected As Boolean
    Public Property Column As Integer

    Public ReadOnly Property DisplayName As String
        Get
            If LocaleId = 0 Then Return "Neutral"
            Return New System.Globalization.CultureInfo(CInt(LocaleId)).DisplayName
        End Get
    End Property
End Class
