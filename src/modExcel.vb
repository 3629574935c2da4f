Imports Microsoft.Office.Interop

Module modExcel

    ''' <summary>
    ''' Get the last row with data in the given sheet.
    ''' </summary>
    ''' <param name="Sheet">The sheet to get the last row of.</param>
    ''' <returns>The index of the last row (1-based)</returns>
    Friend Function LastRow(ByVal Sheet As Excel.Worksheet) As Integer
        Try
            ' Searching backwards from A1 wraps round to the end of the sheet, so the first match
            ' is the bottom-most row that holds a value.
            Return Sheet.Cells.Find("*",
                                    After:=Sheet.Range("A1"),
                                    LookAt:=Excel.XlLookAt.xlPart,
                                    LookIn:=Excel.XlFindLookIn.xlValues,
                                    SearchOrder:=Excel.XlSearchOrder.xlByRows,
                                    SearchDirection:=Excel.XlSearchDirection.xlPrevious,
                                    MatchCase:=False).Row
        Catch ex As Exception
            ' On an empty sheet Find returns Nothing and reading Row throws, so 0 means the sheet
            ' has no data.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Get the last column with data in the given sheet.
    ''' </summary>
    ''' <param name="Sheet">The sheet to get the last column of.</param>
    ''' <returns>The index of the last column (1-based)</returns>
    Friend Function LastColumn(ByVal Sheet As Excel.Worksheet) As Integer
        Try
            ' Same backward search ordered by columns, so the first match is the right-most column
            ' that holds a value.
            Return Sheet.Cells.Find("*",
                                    After:=Sheet.Range("A1"),
                                    LookAt:=Excel.XlLookAt.xlPart,
                                    LookIn:=Excel.XlFindLookIn.xlValues,
                                    SearchOrder:=Excel.XlSearchOrder.xlByColumns,
                                    SearchDirection:=Excel.XlSearchDirection.xlPrevious,
                                    MatchCase:=False).Column
        Catch ex As Exception
            ' 0 means the sheet has no data.
            Return 0
        End Try
    End Function

End Module
