' Moves string tables between a Windows .rc file and an Excel worksheet laid out as Symbol, ID and
' one column per language, with language name, IETF tag and LCID in rows 1 to 3 and strings from
' row 4. ReadRcFile fills that layout, taking IDs from ReadResH. ExportRcFile reads the sheet
' back, writes any IDs and symbols it has to create into the sheet, rewrites the header through
' UpdateResH, and then rewrites the .rc from a .rc_old backup. In that rewrite, each language's
' string tables are replaced by ExportStringTable output, and languages the file lacks are
' appended. LookForResourseH finds the header the .rc includes.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop

Module modRcFile

    ''' <summary>
    ''' Read a *.rc file and create a table in the given Excel sheet with string values for all
    ''' available languages.
    ''' </summary>
    ''' <param name="FileName">Name of the *.rc file.</param>
    ''' <param name="ResSheet">The Excel sheet to use for the table.</param>
    Public Sub ReadRcFile(ByVal FileName As String, ByVal Resource_h As String, ByVal ResSheet As Excel.Worksheet)
        Dim column As Integer
        Dim Delimiters() As Char = {" "c}
        Dim line As String
        Dim SubLine As String
        Dim LcId As Integer
        ' Language columns start at 3, after Symbol and ID. Strings start at row 4 because rows 1
        ' to 3 hold each language's header.
        Dim NextCol As Integer = 3
        Dim row As Integer = 4
        Dim inTable As Boolean = False

        ' Create the table header
        ResSheet.Cells(1, 1) = "Symbol"
        ResSheet.Cells(1, 2) = "ID"
        ResSheet.Columns(1).ColumnWidth = 30
        ResSheet.Columns(2).ColumnWidth = 8
        ResSheet.Columns(2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

        ' Read the symbols from Resource.h
        Dim SymbolMap As Dictionary(Of String, Integer) = ReadResH(Resource_h)

        ' Read the *.rc file and fill the table
        Dim LanguageColumn As New Dictionary(Of Integer, String)
        ' Maps each string key to its row, so the same key under several LANGUAGE sections fills
        ' one row with a value per language column.
        Dim SymbolRow As New Dictionary(Of String, Integer)

        Using sr As New IO.StreamReader(FileName)
            Do
                line = sr.ReadLine

                If line IsNot Nothing Then
                    ' Splits off only the first word, so Words(1) keeps the rest of the line as
                    ' written.
                    Dim Words() As String = line.TrimStart.Split(Delimiters, 2)
                    If Words.Length > 0 Then
                        Select Case Words(0)

                            Case "LANGUAGE"
                                If Words.Length <= 1 Then Continue Do

                                SubLine = Words(1)
                                SubLine = SubLine.TrimStart()
                                SubLine = SubLine.Replace(","c, " "c)
                                ' For example, "LANG_GERMAN, SUBLANG_GERMAN" becomes "LANG_GERMAN
                                ' SUBLANG_GERMAN", which splits into the two names passed to
                                ' LcidForLangSubLang.
                                SubLine = Regex.Replace(SubLine.Trim(), "\s+", " ")

                                Words = SubLine.Split(Delimiters)
                                If Words.Length <= 1 Then Continue Do

                                LcId = LcidForLangSubLang(Words(0), Words(1))
                                ' Each distinct LCID gets a column the first time it appears, and
                                ' later sections of that language reuse it. `column` then stays
                                ' set for the STRINGTABLE lines that follow.
                                If LanguageColumn.ContainsKey(LcId) Then
                                    column = LanguageColumn(LcId)
                                Else
                                    column = NextCol
                                    NextCol = NextCol + 1
                                    LanguageColumn.Add(LcId, column)

                                    ' LCID 0 is labelled Neutral with an empty tag. Other values
                                    ' go through CultureInfo. Row 3 holds the number that
                                    ' ExportRcFile later uses to find this column.
                                    If LcId = 0 Then
                                        ResSheet.Cells(1, column) = "Neutral"
                                        ResSheet.Cells(2, column) = ""
                                        ResSheet.Cells(3, column) = 0
                                    Else
                                        Dim Culture As New System.Globalization.CultureInfo(LcId)
                                        ResSheet.Cells(1, column) = Culture.DisplayName
                                        ResSheet.Cells(2, column) = Culture.IetfLanguageTag
                                        ResSheet.Cells(3, column) = Culture.LCID
                                    End If

                                    ResSheet.Cells(3, column).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                                    ResSheet.Columns(column).ColumnWidth = 50
                                End If

                            Case "STRINGTABLE"
                                inTable = True

                            ' Block delimiters carry no data; only END or } ends the table.
                            Case "BEGIN", "{"

                            Case "END", "}"
                                inTable = False

                            Case Else
                                ' Inside a table each line is a key, either a symbol or a number,
                                ' followed by its quoted text.
                                If inTable Then
                                    Dim Key As String = Words(0)

                                    If Words.Length > 1 Then
                                        SubLine = Words(1).TrimStart()
                                    Else
                                        SubLine = ""
                                    End If
                                    ' When the text is on the next line, the value is read from
                                    ' that line. ExportStringTable writes that form for keys of 24
                                    ' or more characters.
                                    If String.IsNullOrEmpty(SubLine) Then
                                        SubLine = sr.ReadLine().TrimStart()
                                    End If
                                    Dim Value As String
                                    ' Drops the first and last characters, the quotes, so "Hello"
                                    ' becomes Hello. Escape sequences stay as written, matching
                                    ' ExportStringTable, which puts cell text between quotes
                                    ' unchanged.
                                    If Len(SubLine) > 2 Then
                                        Value = SubLine.Substring(1, SubLine.Length - 2)
                                    Else
                                        Value = ""
                                    End If
                                    Dim ResID As Integer
                                    Dim r As Integer
                                    ' A new key gets the next free row. Its ID comes from the
                                    ' header, or from the key itself when the key is a number;
                                    ' otherwise the ID cell stays blank and ExportRcFile assigns
                                    ' one later.
                                    If SymbolRow.ContainsKey(Key) Then
                                        r = SymbolRow(Key)
                                    Else
                                        r = row
                                        row = row + 1
                                        SymbolRow.Add(Key, r)
                                        ResSheet.Cells(r, 1) = Key
                                        If SymbolMap.ContainsKey(Key) Then
                                            ResID = SymbolMap(Key)
                                            ResSheet.Cells(r, 2) = ResID
                                        Else
                                            If IsNumeric(Key) Then
                                                ResID = CType(Key, Integer)
                                                ResSheet.Cells(r, 2) = ResID
                                            End If
                                        End If
                                    End If

                                    ' Prevent values that start with = or ' to be interpreted as formulas
                                    If Value.StartsWith("'") OrElse Value.StartsWith("=") Then
                                        Value = "'" & Value
                                    End If
                                    ' Text format keeps values such as 007 or 1E5 from being
                                    ' turned into numbers.
                                    ResSheet.Cells(r, column).NumberFormat = "@"
                                    ResSheet.Cells(r, column) = Value
                                End If

                        End Select
                    End If
                End If
            Loop While line IsNot Nothing
        End Using
    End Sub

    ''' <summary>
    ''' Export the string tables to a *.rc file
    ''' </summary>
    ''' <param name="FileName">Name of the output file</param>
    ''' <param name="Resource_h">Symbolic constants will be exported to this file</param>
    ''' <param name="ResSheet">The Excel sheet to use as source of the data</param>
    Public Sub ExportRcFile(ByVal FileName As String, ByVal Resource_h As String, ByVal ResSheet As Excel.Worksheet)
        Dim Delimiters() As Char = {" "c}
        Dim row As Integer
        Dim column As Integer
        Dim symbol As String
        Dim IdText As String

        Dim WithSymbols As Boolean
        Dim IdColumn As Integer
        Dim SymbolColumn As Integer

        Dim LastRow As Integer = modExcel.LastRow(ResSheet)
        Dim LastCol As Integer = modExcel.LastColumn(ResSheet)
        ' Strings start at row 4, so a sheet with fewer rows or only one column has nothing to
        ' export. LastRow and LastColumn return 0 for an empty sheet.
        If LastRow < 4 Or LastCol < 2 Then
            MessageBox.Show("Nothing to export", "Excel Resource", MessageBoxButtons.OK)
            Exit Sub
        End If

        Dim A1Text As String = CType(ResSheet.Cells(1, 1).Text, String)
        ' "ID" in B1 means the ReadRcFile layout, with symbols in A and IDs in B. "ID" in A1 means
        ' a layout without symbols, with IDs in A and languages from column B. Both comparisons
        ' ignore case.
        If CType(ResSheet.Cells(1, 2).Text, String).ToUpper() = "ID" Then
            WithSymbols = True
            IdColumn = 2
            SymbolColumn = 1

        ElseIf A1Text.ToUpper() = "ID" Then
            WithSymbols = False
            IdColumn = 1
            SymbolColumn = -1

            If MessageBox.Show("The excel sheet does not contain symbolic names for the resources." & Environment.NewLine & "Do you want to continue with numeric IDs only?",
                               "Excel Resource",
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If
        Else
            MessageBox.Show("Format must contain ""ID"" in cell A1 or cell B1",
                            "Excel Resource",
                            MessageBoxButtons.OK)
            Exit Sub
        End If

        ' Get the ID value from every row and check for duplicate IDs
        Dim IdToRowMap As New Dictionary(Of Integer, Integer)
        Dim HasText As Boolean = False
        Dim HasDuplicates As Boolean = False
        Dim MaxId As Integer = 0
        Dim Id As Integer
        ' First pass: IdToRowMap keeps the first row seen for each ID, so later duplicate rows are
        ' left out. MaxId ends as the highest numeric ID, the base for new IDs.
        For row = 4 To LastRow
            IdText = CType(ResSheet.Cells(row, IdColumn).Text, String)

            If IsNumeric(IdText) Then
                Id = Integer.Parse(IdText)
                If Id > MaxId Then
                    MaxId = Id
                End If
                If IdToRowMap.ContainsKey(Id) Then
                    HasDuplicates = True
                Else
                    IdToRowMap.Add(Id, row)
                End If
            Else
                HasText = True
            End If
        Next

        If HasDuplicates Then
            If MessageBox.Show("The excel sheet contains duplicate resource IDs." & Environment.NewLine &
                               "Only the first occurance will be exported." & Environment.NewLine & Environment.NewLine &
                               "Do you want to export the resource strings anyway?",
                               "Excel Resource",
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If

        ' Create new IDs for all resources that do not contain an ID.
        If HasText Then
            ' Rows with a blank or non-numeric ID get MaxId+1, MaxId+2 and so on, written back
            ' into the sheet. With IDs 100 and 105 and two blank rows, those rows get 106 and 107,
            ' which are above every existing key.
            For row = 4 To LastRow
                IdText = CType(ResSheet.Cells(row, IdColumn).Text, String)
                If Not IsNumeric(IdText) Then
                    MaxId = MaxId + 1
                    ResSheet.Cells(row, IdColumn) = MaxId
                    IdToRowMap.Add(MaxId, row)
                End If
            Next
        End If

        ' Regenerate the symbolic constants
        Dim SymbolMap As New Dictionary(Of String, Integer)
        ' Every data row gets a symbol, which is written back to the sheet when it changes. IdText
        ' is read again so the IDs assigned above are used.
        If WithSymbols Then
            For row = 4 To LastRow
                symbol = CType(ResSheet.Cells(row, SymbolColumn).Text, String)
                IdText = CType(ResSheet.Cells(row, IdColumn).Text, String)

                If String.IsNullOrEmpty(symbol) Then
                    symbol = "IDS_STRING_" & IdText
                    ResSheet.Cells(row, SymbolColumn) = symbol
                End If

                ' A symbol already taken by an earlier row becomes IDS_STRING_<id>, then gets _1,
                ' _2 and so on until unused. A second IDS_OK on ID 6 becomes IDS_STRING_6, or
                ' IDS_STRING_6_1 if that name is taken.
                If SymbolMap.ContainsKey(symbol) Then
                    symbol = "IDS_STRING_" & IdText
                    Dim BaseSymbol As String = symbol
                    Dim SymbolID As Integer = 0
                    Do While SymbolMap.ContainsKey(symbol)
                        SymbolID += 1
                        symbol = BaseSymbol & "_" & SymbolID
                    Loop
                    ResSheet.Cells(row, SymbolColumn) = symbol
                End If

                ' Rows that share an ID give two symbols with one value. UpdateResH then shows its
                ' error dialog and leaves the header unchanged.
                SymbolMap.Add(symbol, CType(IdText, Integer))
            Next

            ' The header is written before the .rc file, so the symbolic keys written below have
            ' matching defines.
            UpdateResH(Resource_h, SymbolMap)
        End If

        ' Sort the IDs
        ' Ascending order keeps each group of 16 IDs together, so ExportStringTable opens one
        ' block per group.
        Dim SortedIdList As List(Of Integer) = IdToRowMap.Keys.OrderBy(Function(p) p).ToList()

        ' Get a list of all available languages.
        Dim LanguageWritten As New Dictionary(Of Integer, Boolean)
        Dim LanguageColumn As New Dictionary(Of Integer, Integer)     ' LCID to column map
        ' Only columns with a numeric row-3 cell count as languages; that cell is the LCID
        ' ReadRcFile stored. LanguageWritten tracks which ones have been exported.
        For column = IdColumn + 1 To LastCol
            Dim LcidAny = ResSheet.Cells(3, column).Text
            If IsNumeric(LcidAny) Then
                Dim Lcid As Integer = Integer.Parse(CType(LcidAny, String))
                LanguageWritten.Add(Lcid, False)
                LanguageColumn.Add(Lcid, column)
            End If
        Next

        ' Backup the existing *.rc file
        Dim fullPath = IO.Path.GetFullPath(FileName)
        ' The .rc is moved to name.rc_old and the new file is written in its place. An existing
        ' backup is made writable and deleted first, because Move fails when the target exists.
        Dim rcBackupName As String = IO.Path.GetDirectoryName(fullPath) & "\" & IO.Path.GetFileNameWithoutExtension(fullPath) & ".rc_old"
        If IO.File.Exists(rcBackupName) Then
            IO.File.SetAttributes(rcBackupName, IO.FileAttributes.Normal)
            IO.File.Delete(rcBackupName)
        End If
        IO.File.Move(fullPath, rcBackupName)

        ' Update the existing *.rc file. All information that are not related to string tables is blindly
        ' copied to the new file.
        Using sr As New IO.StreamReader(rcBackupName)
            Using sw As New IO.StreamWriter(fullPath, False, System.Text.Encoding.UTF8)

                ' inTable is set while the lines of a replaced table are skipped, and AfterTable
                ' drops the blank lines that follow one. StartLanguage and StartColumn hold the
                ' current section's LCID and sheet column, with -1 when unknown.
                Dim inTable As Boolean = False
                Dim AfterTable As Boolean = False
                Dim line As String
                Dim StartLanguage As Integer = -1
                Dim StartColumn As Integer = -1
                Do
                    line = sr.ReadLine
                    If line IsNot Nothing Then
                        Dim Write As Boolean = True

                        ' Check for an empty line after a text table. After a table, there may be
                        ' one ore more empty lines that will be removed.
                        Dim TrimmedLine = line.TrimStart()
                        If String.IsNullOrEmpty(TrimmedLine) Then
                            ' ExportStringTable ends each block with a blank line, so blanks after
                            ' a replaced table are dropped, keeping the spacing from growing with
                            ' each export.
                            If AfterTable Then
                                Write = False
                            End If
                        Else
                            AfterTable = False
                        End If

                        Dim words() As String = TrimmedLine.Split(Delimiters, 2)
                        If words.Length > 0 Then
                            Select Case words(0)
                                Case "LANGUAGE"
                                    ' A LANGUAGE line without arguments is copied and leaves the
                                    ' previous section's language in effect.
                                    If words.Length <= 1 Then GoTo WriteLn

                                    words = Regex.Replace(words(1).TrimStart().Replace(","c, " "c).Trim(), "\s+", " ").Split(Delimiters)

                                    ' A language with no sheet column keeps StartColumn at -1. Its
                                    ' string tables then reach Case Else with inTable false and
                                    ' are copied unchanged.
                                    StartLanguage = -1
                                    StartColumn = -1
                                    If words.Length > 1 Then
                                        StartLanguage = LcidForLangSubLang(words(0), words(1))
                                        If LanguageColumn.ContainsKey(StartLanguage) Then
                                            StartColumn = LanguageColumn(StartLanguage)
                                        End If
                                    End If

                                Case "STRINGTABLE"
                                    ' The first table of a language in the sheet is replaced by
                                    ' all of that language's strings. Later tables of the same
                                    ' language are dropped without new output. The STRINGTABLE
                                    ' line, its BEGIN and its entries are all suppressed.
                                    If StartColumn <> -1 Then
                                        inTable = True
                                        Write = False

                                        ' Export the strings
                                        If Not LanguageWritten(StartLanguage) Then
                                            ExportStringTable(ResSheet,
                                                              SortedIdList, IdToRowMap,
                                                              StartColumn,
                                                              WithSymbols, SymbolColumn,
                                                              sw)
                                            LanguageWritten(StartLanguage) = True
                                        End If
                                    End If

                                Case "END", "}"
                                    ' Only the END closing a replaced table is consumed; END lines
                                    ' of other resources, such as menus or dialogs, are copied.
                                    If inTable Then
                                        Write = False
                                        inTable = False
                                        AfterTable = True
                                    End If

                                Case Else
                                    If inTable Then Write = False

                            End Select
                        End If
WriteLn:
                        If Write Then sw.WriteLine(line)
                    End If
                Loop While line IsNot Nothing

                ' Write the remaining languages.
                For Each StartLanguage In (From p In LanguageWritten Where Not p.Value Select p.Key).ToArray

                    ' Sheet languages with no LANGUAGE section in the file are appended at the end
                    ' under a generated LANGUAGE line. LangSubLangForLcid fills the two names
                    ' through its ByRef arguments. When no name comes back, the language is
                    ' reported and skipped.
                    Dim TextLanguage As String = Nothing
                    Dim TextSubLang As String = Nothing
                    LangSubLangForLcid(StartLanguage, TextLanguage, TextSubLang)

                    If String.IsNullOrEmpty(TextLanguage) Then
                        Dim culture As System.Globalization.CultureInfo = Nothing
                        ' LCID 0 is the Neutral column; the invariant culture only supplies a
                        ' display name for the message.
                        If StartLanguage = 0 Then
                            culture = System.Globalization.CultureInfo.InvariantCulture
                        Else
                            culture = New System.Globalization.CultureInfo(StartLanguage)
                        End If
                        MessageBox.Show("Don't know the LANGUAGE_XXX define for the language " & culture.DisplayName)

                    Else
                        sw.WriteLine(String.Format("LANGUAGE {0}, {1}", TextLanguage, TextSubLang))
                        sw.WriteLine()

                        StartColumn = LanguageColumn(StartLanguage)
                        ExportStringTable(ResSheet,
                                          SortedIdList, IdToRowMap,
                                          StartColumn,
                                          WithSymbols, SymbolColumn,
                                          sw)
                        LanguageWritten(StartLanguage) = True
                    End If
                Next

            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Scans the top of an .rc file for #include "name" lines and returns True for the first one
    ''' whose path, resolved against the .rc file's folder, exists. ResHFile takes each candidate in
    ''' turn, so after False it holds the last nonexistent candidate, or its original value if no
    ''' include matched.
    ''' </summary>
    Public Function LookForResourseH(ByVal RcFileName As String, ByRef ResHFile As String) As Boolean
        Dim line As String

        ' Only the quoted include form matches; #include <...> lines are ignored. An absolute name
        ' passes through Path.Combine unchanged.
        Dim rx = New Regex("\s*#include\s+""(?<file>[^""]+)""")
        Dim i As Integer = 0
        Dim Found As Boolean = False
        Dim Directory As String = IO.Path.GetDirectoryName(RcFileName)

        Using sr As New IO.StreamReader(RcFileName)
            Do
                line = sr.ReadLine()
                ' The counter ends the scan after at most 101 lines.
                i = i + 1
                If line IsNot Nothing Then
                    Dim match = rx.Match(line)
                    If match.Success Then
                        Dim file As String = match.Groups("file").Value
                        ResHFile = IO.Path.Combine(Directory, file)
                        If IO.File.Exists(ResHFile) Then
                            Found = True
                            Exit Do
                        End If
                    End If
                End If
            Loop While line IsNot Nothing AndAlso i <= 100
        End Using

        Return Found
    End Function

    ''' <summary>
    ''' Writes one language column as STRINGTABLE blocks, each holding IDs that differ only in their
    ''' lowest four bits. IdArray must be sorted ascending so each 16-ID group arrives together; an
    ''' unsorted list would open the same group again in a later block.
    ''' </summary>
    Private Sub ExportStringTable(ByVal ResSheet As Excel.Worksheet, ByVal IdArray As List(Of Integer), ByVal IdToRowMap As Dictionary(Of Integer, Integer), ByVal Column As Integer, ByVal WithSymbols As Boolean, ByVal SymbolColumn As Long, ByVal sw As IO.StreamWriter)

        Dim CurrentMsbSection As Integer = -1
        Dim SymbolOrID As String
        For Each resId As Integer In IdArray
            Dim row = IdToRowMap(resId)
            ' Cell text goes between quotes unchanged; quotes or backslashes in it are not escaped
            ' here.
            Dim value As String = CType(ResSheet.Cells(row, Column).Text, String)
            ' Clearing the low four bits gives the group: 100 and 101 both give 96, while 112
            ' gives 112 and opens a new block.
            Dim msbSection = resId And Not &HF
            If msbSection <> CurrentMsbSection Then
                If CurrentMsbSection <> -1 Then
                    sw.WriteLine("END")
                    sw.WriteLine()
                End If

                sw.WriteLine("STRINGTABLE DISCARDABLE")
                sw.WriteLine("BEGIN")
                CurrentMsbSection = msbSection
            End If

            ' With symbols, the key is the sheet's symbol cell; otherwise it is the decimal ID.
            If WithSymbols Then
                SymbolOrID = CType(ResSheet.Cells(row, SymbolColumn).Text, String)
            Else
                SymbolOrID = CType(resId, String)
            End If

            Dim line As String
            ' Keys under 24 characters are padded so every text starts at character 29; "IDS_OK"
            ' gets 18 spaces. Longer keys put the text on the next line after 28 spaces, the form
            ' ReadRcFile's next-line read accepts.
            Dim blanks As Integer = 24 - Len(SymbolOrID)
            If blanks < 1 Then
                line = "    " & SymbolOrID
                sw.WriteLine(line)
                line = "                            """ & value & """"
                sw.WriteLine(line)
            Else
                line = "    " & SymbolOrID & New String(" "c, blanks) & """" & value & """"
                sw.WriteLine(line)
            End If
        Next

        ' Closes the last open block. With an empty IdArray, nothing is written.
        If CurrentMsbSection <> -1 Then
            sw.WriteLine("END")
            sw.WriteLine()
        End If
    End Sub

End Module
