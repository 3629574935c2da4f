' Stand-in for Microsoft.Office.Interop.Excel: an in-memory workbook whose sheets really hold their
' cells. Only the members that the add-in and the stand-in host call.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignLeft = -4131
    End Enum

    Public Enum XlLookAt
        xlWhole = 1
        xlPart = 2
    End Enum

    Public Enum XlFindLookIn
        xlValues = -4163
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
        xlByColumns = 2
    End Enum

    Public Enum XlSearchDirection
        xlNext = 1
        xlPrevious = 2
    End Enum

    Public Class Application
        Public ReadOnly Property ActiveWorkbook As New Workbook
    End Class

    Public Class Workbook
        Public Property ActiveSheet As Worksheet
        Public ReadOnly Property Worksheets As Sheets

        Public Sub New()
            Worksheets = New Sheets(Me)
            Worksheets.Add()
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly mBook As Workbook
        Private ReadOnly mSheets As New List(Of Worksheet)

        Friend Sub New(ByVal book As Workbook)
            mBook = book
        End Sub

        ''' <summary>
        ''' A new sheet, before the active one as in Excel, which becomes the active sheet.
        ''' </summary>
        Public Function Add() As Worksheet
            Dim sheet As New Worksheet(mBook)
            sheet.Name = "Sheet" & (mSheets.Count + 1)
            mSheets.Insert(Math.Max(0, mSheets.IndexOf(mBook.ActiveSheet)), sheet)
            sheet.Activate()
            Return sheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mSheets.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly mBook As Workbook
        Private mName As String
        Friend ReadOnly CellMap As New Dictionary(Of Tuple(Of Integer, Integer), Range)
        Friend ReadOnly ColumnMap As New Dictionary(Of Integer, Range)

        Friend Sub New(ByVal book As Workbook)
            mBook = book
            Cells = New Range(Me, 0, 0)
            Columns = New Range(Me, 0, -1)
        End Sub

        Public ReadOnly Property Cells As Range
        Public ReadOnly Property Columns As Range

        ''' <summary>
        ''' Excel refuses a name longer than 31 characters or one holding \ / ? * [ ] or :.
        ''' </summary>
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                If value.Length > 31 OrElse value.IndexOfAny("\/?*[]:".ToCharArray()) >= 0 Then
                    Throw New ArgumentException("That name is not valid for a sheet: " & value)
                End If
                mName = value
            End Set
        End Property

        Public Sub Activate()
            mBook.ActiveSheet = Me
        End Sub

        ''' <summary>
        ''' A cell in A1 notation, such as "B12".
        ''' </summary>
        Public ReadOnly Property Range(ByVal Cell1 As String) As Range
            Get
                Dim m = System.Text.RegularExpressions.Regex.Match(Cell1.ToUpperInvariant(), "^([A-Z]+)(\d+)$")
                Dim col As Integer = 0
                For Each c In m.Groups(1).Value
                    col = col * 26 + AscW(c) - AscW("A"c) + 1
                Next
                Return Cells(CInt(m.Groups(2).Value), col)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A single cell (Row and Column from 1), a whole column (Row -1), or all the cells of a sheet
    ''' (Row 0, Column 0) or all its columns (Row 0, Column -1), whose Item gives a cell or a column.
    ''' </summary>
    Public Class Range
        Private ReadOnly mSheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal column As Integer)
            mSheet = sheet
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public Property Value As Object
        Public Property NumberFormat As Object
        Public Property HorizontalAlignment As Object
        Public Property ColumnWidth As Object

        ''' <summary>
        ''' What the cell shows: a string's one leading apostrophe is hidden, as in Excel.
        ''' </summary>
        Public ReadOnly Property Text As Object
            Get
                Dim s As String = If(Value Is Nothing, "", Value.ToString())
                Return If(s.StartsWith("'"), s.Substring(1), s)
            End Get
        End Property

        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                If Column = -1 Then
                    Dim key = CInt(RowIndex)
                    If Not mSheet.ColumnMap.ContainsKey(key) Then mSheet.ColumnMap(key) = New Range(mSheet, -1, key)
                    Return mSheet.ColumnMap(key)
                End If
                Dim cell = Tuple.Create(CInt(RowIndex), CInt(ColumnIndex))
                If Not mSheet.CellMap.ContainsKey(cell) Then mSheet.CellMap(cell) = New Range(mSheet, cell.Item1, cell.Item2)
                Return mSheet.CellMap(cell)
            End Get
            Set(value As Object)
                Item(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Searches the sheet's non-empty cells by rows or by columns, forwards or backwards from
        ''' the cell after After, wrapping round; Nothing where none matches.
        ''' </summary>
        Public Function Find(ByVal What As Object, Optional ByVal After As Object = Nothing, Optional ByVal LookIn As Object = Nothing,
                             Optional ByVal LookAt As Object = Nothing, Optional ByVal SearchOrder As Object = Nothing,
                             Optional ByVal SearchDirection As Object = Nothing, Optional ByVal MatchCase As Object = Nothing) As Range
            Dim pattern As String = If(LookAt Is Nothing OrElse LookAt = XlLookAt.xlPart, "*" & What & "*", What)
            Dim byColumns As Boolean = (SearchOrder IsNot Nothing AndAlso SearchOrder = XlSearchOrder.xlByColumns)
            Dim order As Func(Of Range, Long) = Function(r) If(byColumns, CLng(r.Column) << 32 Or r.Row, CLng(r.Row) << 32 Or r.Column)
            Dim found = mSheet.CellMap.Values.Where(Function(r) r.Text <> "" AndAlso
                If(MatchCase = True, r.Text Like pattern, r.Text.ToUpper() Like pattern.ToUpper())).OrderBy(order).ToList()
            If found.Count = 0 Then Return Nothing
            Dim start As Long = If(After Is Nothing, 0, order(CType(After, Range)))
            If SearchDirection IsNot Nothing AndAlso SearchDirection = XlSearchDirection.xlPrevious Then
                Return If(found.LastOrDefault(Function(r) order(r) < start), found.Last())
            End If
            Return If(found.FirstOrDefault(Function(r) order(r) > start), found.First())
        End Function
    End Class

End Namespace
