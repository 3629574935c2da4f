''' <summary>
''' Checks the helpers that convert between LANG_/SUBLANG_ names or numbers and LCIDs, parse #define
''' lines, find the header an rc file includes, and find a sheet's last filled row and column.
''' </summary>
Public Class RulesTests

    <Fact>
    Public Sub LanguageNamesAndNumbersConvertBothWays()
        ' The LCID is sublanguage * 1024 + language, so Swiss 2 and German 7 give 2055. An unknown
        ' name counts as 0, giving 1024 for LANG_KLINGON and 9 for SUBLANG_KLINGON.
        Assert.Equal(2055, LcidForLangSubLang("LANG_GERMAN", "SUBLANG_GERMAN_SWISS"))
        Assert.Equal(1033, LcidForLangSubLang("9", "1"))
        Assert.Equal(1024, LcidForLangSubLang("LANG_KLINGON", "SUBLANG_DEFAULT"))
        Assert.Equal(9, LcidForLangSubLang("LANG_ENGLISH", "SUBLANG_KLINGON"))

        Dim Lang As String = Nothing, SubLang As String = Nothing
        LangSubLangForLcid(2055, Lang, SubLang)
        ' Sublanguage 2 maps back to SUBLANG_SYS_DEFAULT, which shares that number, so the round
        ' trip still gives 2055.
        Assert.Equal({"LANG_GERMAN", "SUBLANG_SYS_DEFAULT"}, {Lang, SubLang})
        Assert.Equal(2055, LcidForLangSubLang(Lang, SubLang))
        LangSubLangForLcid(&H3F0, Lang, SubLang)
        ' &H3F0 splits into language 1008, which has no name, and sublanguage 0.
        Assert.Equal({"", "SUBLANG_NEUTRAL"}, {Lang, SubLang})
    End Sub

    <Fact>
    Public Sub ReadResHTakesOnlyDefinesOfANameAndANumber()
        Using Host As New AddInHost
            Dim Header = Host.WriteFile("resource.h", String.Join(vbLf, {
                "#define  IDS_ONE   1", "#define IDS_HEX 0x10", "#define IDS_COMMENT 3 // three", "#define IDS_NONE",
                "#ifdef APSTUDIO_INVOKED", "    #define IDS_INDENTED 4", "#undef IDS_ONE 5"}))
            ' Hex values, trailing comments, a missing value and #undef are all rejected, while
            ' extra and leading spaces are accepted.
            Assert.Equal(New Dictionary(Of String, Integer) From {{"IDS_ONE", 1}, {"IDS_INDENTED", 4}}, ReadResH(Header))
        End Using
    End Sub

    <Fact>
    Public Sub LookForResourceHTakesTheFirstIncludeBesideTheRc()
        Using Host As New AddInHost
            Host.WriteFile("first.h", "")
            Host.WriteFile("resource.h", "")
            Dim Found As String = Nothing
            ' missing.h does not exist and the angle-bracket include is skipped, so the indented
            ' quoted first.h is the one found.
            Assert.True(LookForResourseH(Host.WriteFile("App.rc", "#include ""missing.h""" & vbLf & "#include <first.h>" & vbLf &
                                                                  "  #include ""first.h""" & vbLf & "#include ""resource.h"""), Found))
            Assert.Equal(IO.Path.Combine(Host.Folder, "first.h"), Found)
            Assert.False(LookForResourseH(Host.WriteFile("None.rc", "#include ""missing.h"""), Found))
        End Using
    End Sub

    <Fact>
    Public Sub LastRowAndColumnAreTheLastFilledOnesOrZero()
        Using Host As New AddInHost
            Assert.Equal({0, 0}, {modExcel.LastRow(Host.Sheet), modExcel.LastColumn(Host.Sheet)})
            Host.Sheet.Cells(2, 5) = "right"
            Host.Sheet.Cells(7, 2) = "low"
            ' A cell that has only a number format does not count as filled.
            Host.Sheet.Cells(9, 9).NumberFormat = "@"
            Assert.Equal({7, 5}, {modExcel.LastRow(Host.Sheet), modExcel.LastColumn(Host.Sheet)})
        End Using
    End Sub

End Class
