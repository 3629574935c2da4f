''' <summary>
''' Checks the round trip between a resource script, its header and a worksheet. ReadRc writes
''' Script and Header into the host's folder and loads them into the sheet. The tests then edit
''' cells and call ExportRcFile, which must rewrite both files, and the result must read back to the
''' same rows. Rows flattens the sheet into pipe-joined strings so that a whole layout compares in
''' one assertion.
''' </summary>
Public Class RcFileTests

    Private Const Header As String =
        "#define IDS_HELLO                       101" & vbLf &
        "#define IDS_BYE                         102" & vbLf &
        "#define IDS_ONLY_DE                     103" & vbLf &
        "#define IDS_A_VERY_LONG_SYMBOL_NAME_HERE 120" & vbLf &
        "#define IDI_ICON1                       200" & vbLf

    ''' <summary>
    ''' Covers a symbol whose text sits on the next line, IDS_MISSING with no #define, and
    ''' IDS_ONLY_DE, which appears only in the German table.
    ''' </summary>
    Private Const Script As String =
        "#include ""resource.h""" & vbLf &
        "IDI_ICON1 ICON ""app.ico""" & vbLf &
        "LANGUAGE LANG_ENGLISH, SUBLANG_ENGLISH_US" & vbLf &
        "STRINGTABLE" & vbLf & "BEGIN" & vbLf &
        "    IDS_HELLO               ""Hello""" & vbLf &
        "    IDS_BYE                 ""Bye""" & vbLf &
        "    IDS_A_VERY_LONG_SYMBOL_NAME_HERE" & vbLf &
        "                            ""Long""" & vbLf &
        "    IDS_MISSING             ""Missing""" & vbLf &
        "END" & vbLf & vbLf &
        "LANGUAGE LANG_GERMAN, SUBLANG_GERMAN" & vbLf &
        "STRINGTABLE" & vbLf & "BEGIN" & vbLf &
        "    IDS_HELLO               ""Hallo""" & vbLf &
        "    IDS_ONLY_DE             ""Nur deutsch""" & vbLf &
        "END" & vbLf

    Private Shared Function ReadRc(ByVal Host As AddInHost) As Excel.Worksheet
        ReadRcFile(Host.WriteFile("App.rc", Script), Host.WriteFile("resource.h", Header), Host.Sheet)
        Return Host.Sheet
    End Function

    ''' <summary>
    ''' Each row of the sheet from row 1, as its cells' text from column 1 to 5.
    ''' </summary>
    Private Shared Function Rows(ByVal Sheet As Excel.Worksheet) As String()
        ' Empty cells give empty text, so most expected rows end in a bare pipe for column 5.
        Return Enumerable.Range(1, modExcel.LastRow(Sheet)).Select(Function(r) String.Join("|", Enumerable.Range(1, 5).Select(Function(c) Sheet.Cells(r, c).Text))).ToArray()
    End Function

    <Fact>
    Public Sub ReadRcGivesSymbolIdAndOneColumnPerLanguage()
        Using Host As New AddInHost
            Dim German As New System.Globalization.CultureInfo(1031), English As New System.Globalization.CultureInfo(1033)
            ' Rows 1 to 3 hold each language's display name, tag and LCID. IDS_MISSING keeps an
            ' empty ID, and IDS_ONLY_DE comes last because it is first met in the German table.
            Assert.Equal({"Symbol|ID|" & English.DisplayName & "|" & German.DisplayName & "|",
                          "||en-US|de-DE|",
                          "||1033|1031|",
                          "IDS_HELLO|101|Hello|Hallo|",
                          "IDS_BYE|102|Bye||",
                          "IDS_A_VERY_LONG_SYMBOL_NAME_HERE|120|Long||",
                          "IDS_MISSING||Missing||",
                          "IDS_ONLY_DE|103||Nur deutsch|"}, Rows(ReadRc(Host)))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRcRewritesTablesAndHeaderAndKeepsTheRest()
        Using Host As New AddInHost
            Dim Sheet = ReadRc(Host)
            ' Row 9 is the first free row, and filling rows 1 to 3 of column 5 makes that column a
            ' French language column.
            Sheet.Cells(9, 1) = "IDS_NEW"
            Sheet.Cells(9, 3) = "New"
            Sheet.Cells(1, 5) = "French (France)"
            Sheet.Cells(2, 5) = "fr-FR"
            Sheet.Cells(3, 5) = 1036
            Sheet.Cells(4, 5) = "Bonjour"
            ExportRcFile(IO.Path.Combine(Host.Folder, "App.rc"), IO.Path.Combine(Host.Folder, "resource.h"), Sheet)

            ' Index 6 is sheet row 7. The two symbols without an ID get 121 and 122, which follow
            ' 120, the highest string ID, and not the icon's 200.
            Assert.Equal("IDS_MISSING|121|Missing||", Rows(Sheet)(6))
            Assert.Equal("IDS_NEW|122|New||", Rows(Sheet)(8))
            ' The _old files hold the original texts unchanged.
            Assert.Equal(Script, IO.File.ReadAllText(IO.Path.Combine(Host.Folder, "App.rc_old")))
            Assert.Equal(Header, IO.File.ReadAllText(IO.Path.Combine(Host.Folder, "resource.h_old")))
            Dim NewHeader = IO.File.ReadAllLines(IO.Path.Combine(Host.Folder, "resource.h"))
            ' Splitting on spaces and dropping #define makes the check ignore spacing. The new
            ' defines land in ID order, before IDI_ICON1.
            Assert.Equal({"IDS_HELLO 101", "IDS_BYE 102", "IDS_ONLY_DE 103", "IDS_A_VERY_LONG_SYMBOL_NAME_HERE 120", "IDS_MISSING 121", "IDS_NEW 122", "IDI_ICON1 200"},
                         NewHeader.Select(Function(l) String.Join(" ", l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Skip(1))))

            Dim NewScript = IO.File.ReadAllLines(IO.Path.Combine(Host.Folder, "App.rc"))
            Assert.Equal({"#include ""resource.h""", "IDI_ICON1 ICON ""app.ico""", "LANGUAGE LANG_ENGLISH, SUBLANG_ENGLISH_US"}, NewScript.Take(3))
            Assert.Equal(1, NewScript.Count(Function(l) l = "LANGUAGE LANG_GERMAN, SUBLANG_GERMAN"))
            Assert.Equal(1, NewScript.Count(Function(l) l = "LANGUAGE LANG_FRENCH, SUBLANG_DEFAULT"))
            Assert.Equal(6, NewScript.Count(Function(l) l.StartsWith("STRINGTABLE")))
            ' Each table block holds IDs of one group of 16 only.
            Dim Ids = ReadResH(IO.Path.Combine(Host.Folder, "resource.h"))
            ' Lines between STRINGTABLE and END add their symbol's ID. With id \ 16, 101 and 103
            ' share group 6 while 120 falls in group 7, so they need separate blocks.
            ' Assert.Single also fails on a block that holds no known symbol.
            Dim Block As New List(Of Integer)
            For Each Line In NewScript
                Dim Symbol = Line.Trim().Split(" "c)(0)
                If Line.StartsWith("STRINGTABLE") Then
                    Block.Clear()
                ElseIf Line = "END" Then
                    Assert.Single(Block.Select(Function(id) id \ 16).Distinct())
                ElseIf Ids.ContainsKey(Symbol) Then
                    Block.Add(Ids(Symbol))
                End If
            Next

            ' The new script reads back as the sheet it was written from.
            Dim Expected = Rows(Sheet)
            Host.Application.ActiveWorkbook.Worksheets.Add()
            ReadRcFile(IO.Path.Combine(Host.Folder, "App.rc"), IO.Path.Combine(Host.Folder, "resource.h"), Host.Sheet)
            ' Both sides are sorted, so only the rows' content must match, not their order.
            Assert.Equal(Expected.OrderBy(Function(r) r), Rows(Host.Sheet).OrderBy(Function(r) r))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRcRenamesRepeatedAndMissingSymbols()
        Using Host As New AddInHost
            Dim Sheet = Host.Sheet
            ' The grid has three cells per row starting at row 1, so index 9 lands on row 4,
            ' column 1.
            Dim Cells = {"Symbol", "ID", "English", "", "", "en-US", "", "", "1033", "IDS_X", "10", "a", "IDS_X", "11", "b", "", "12", "c", "IDS_STRING_14", "13", "d", "IDS_X", "14", "e"}
            For i = 0 To Cells.Length - 1
                Sheet.Cells(i \ 3 + 1, i Mod 3 + 1) = Cells(i)
            Next
            ExportRcFile(Host.WriteFile("App.rc", "LANGUAGE LANG_ENGLISH, SUBLANG_ENGLISH_US" & vbLf), Host.WriteFile("resource.h", "#define IDS_OLD 1" & vbLf), Sheet)

            ' Later repeats of IDS_X and the blank symbol become IDS_STRING_ plus their ID. Row
            ' 8's IDS_STRING_14 would clash with row 7's symbol, so it gets _1.
            Assert.Equal({"IDS_X", "IDS_STRING_11", "IDS_STRING_12", "IDS_STRING_14", "IDS_STRING_14_1"}, Enumerable.Range(4, 5).Select(Function(r) Sheet.Cells(r, 1).Text))
            Dim Ids = ReadResH(IO.Path.Combine(Host.Folder, "resource.h"))
            ' IDS_OLD from the old header survives the export.
            Assert.Equal({10, 11, 12, 13, 14, 1}, {Ids("IDS_X"), Ids("IDS_STRING_11"), Ids("IDS_STRING_12"), Ids("IDS_STRING_14"), Ids("IDS_STRING_14_1"), Ids("IDS_OLD")})
        End Using
    End Sub

End Class
