''' <summary>
''' Checks reading and writing of compiled .res files through ResFile. NewFile builds an in-memory
''' ResFile from a map of (locale, resource ID) to text, and Import reads a file back into the same
''' kind of map, so saved and loaded contents compare directly. The tests cover plain saving,
''' keeping unrelated resources on export, merging, and agreement with windres in both directions.
''' </summary>
Public Class ResFileTests

    Private Shared ReadOnly Texts As New Dictionary(Of Tuple(Of UInt32, UInt32), String) From {
        {Tuple.Create(1033UI, 1UI), "One"}, {Tuple.Create(1033UI, 2UI), "Two"}, {Tuple.Create(1033UI, 17UI), "Seventeen"},
        {Tuple.Create(1033UI, 300UI), "Three hundred"}, {Tuple.Create(1031UI, 1UI), "Eins"}, {Tuple.Create(1031UI, 300UI), "Dreihundert"}}

    Private Shared Function NewFile(ByVal Filename As String, ByVal Strings As Dictionary(Of Tuple(Of UInt32, UInt32), String)) As ResFile
        Dim Res As New ResFile With {.Filename = Filename}
        For Each s In Strings
            Res.Strings.Add(New ResString With {.LocaleId = s.Key.Item1, .ResId = s.Key.Item2, .Text = s.Value})
        Next
        Return Res
    End Function

    ''' <summary>
    ''' Tries every locale with every resource ID and skips pairs that have no string, so locales
    ''' with different ID sets both come back whole.
    ''' </summary>
    Private Shared Function Import(ByVal Filename As String) As Dictionary(Of Tuple(Of UInt32, UInt32), String)
        Dim Res As New ResFile With {.Filename = Filename}
        Res.Import()
        Dim Strings As New Dictionary(Of Tuple(Of UInt32, UInt32), String)
        For Each Locale In Res.Strings.Locales
            For Each Id In Res.Strings.ResIds
                Dim s = Res.Strings.GetByLocaleAndResId(Locale, Id)
                If s IsNot Nothing Then Strings.Add(Tuple.Create(Locale, Id), s.Text)
            Next
        Next
        Return Strings
    End Function

    ''' <summary>
    ''' An RCDATA resource with a named NAME, as its whole entry.
    ''' </summary>
    Private Shared ReadOnly RcData As Byte() = {5, 0, 0, 0, 44, 0, 0, 0, &HFF, &HFF, 10, 0,
        AscW("D"), 0, AscW("A"), 0, AscW("T"), 0, AscW("A"), 0, AscW("1"), 0, AscW("X"), 0, 0, 0, 0, 0,
        0, 0, 0, 0, &H30, 0, 9, 4, 0, 0, 0, 0, 0, 0, 0, 0, 1, 2, 3, 4, 5, 0, 0, 0}

    <Fact>
    Public Sub ReadResGivesTheSavedIdsLocalesAndStrings()
        Using Host As New AddInHost
            Dim Filename = IO.Path.Combine(Host.Folder, "Strings.res")
            NewFile(Filename, Texts).SaveAsNewFile()
            Dim Res As New ResFile With {.Filename = Filename}
            Res.Import()
            ' IDs and locales come back ascending and without repeats, whatever order they were
            ' added in.
            Assert.Equal({1UI, 2UI, 17UI, 300UI}, Res.Strings.ResIds)
            Assert.Equal({1031UI, 1033UI}, Res.Strings.Locales)
            Assert.Equal(Texts.OrderBy(Function(s) s.Key), Import(Filename).OrderBy(Function(s) s.Key))
        End Using
    End Sub

    <Fact>
    Public Sub SaveResKeepsOtherResourcesAndReplacesOrMergesStrings()
        Using Host As New AddInHost
            Dim Filename = IO.Path.Combine(Host.Folder, "Strings.res")
            Dim Sheet As New Dictionary(Of Tuple(Of UInt32, UInt32), String) From {{Tuple.Create(1033UI, 1UI), "New one"}, {Tuple.Create(1033UI, 40UI), "Forty"}}
            ' Each call rebuilds the file from Texts plus the appended RcData entry, then returns
            ' a ResFile holding only the two sheet strings. This way every save below starts from
            ' the same old file.
            Dim Old = Function()
                          NewFile(Filename, Texts).SaveAsNewFile()
                          Using f = IO.File.Open(Filename, IO.FileMode.Append)
                              f.Write(RcData, 0, RcData.Length)
                          End Using
                          Return NewFile(Filename, Sheet)
                      End Function

            ' BitConverter.ToString turns both byte runs into hex text, so the check becomes a
            ' substring search.
            Dim HoldsRcData = Function() BitConverter.ToString(IO.File.ReadAllBytes(Filename)).Contains(BitConverter.ToString(RcData))

            ' SaveAsNewFile drops everything old: the extra entry and all of the Texts strings.
            Old().SaveAsNewFile()
            Assert.False(HoldsRcData())
            Assert.Equal(Sheet.OrderBy(Function(s) s.Key), Import(Filename).OrderBy(Function(s) s.Key))

            ' Export(False) keeps the extra entry but replaces all strings with the sheet's
            ' strings.
            Old().Export(False)
            Assert.True(HoldsRcData())
            Assert.Equal(Sheet.OrderBy(Function(s) s.Key), Import(Filename).OrderBy(Function(s) s.Key))

            ' Export(True) also keeps the extra entry and merges the strings: (1033, 1) becomes
            ' New one, (1033, 40) is added, and the rest of Texts stays.
            Old().Export(True)
            Assert.True(HoldsRcData())
            Dim Merged = New Dictionary(Of Tuple(Of UInt32, UInt32), String)(Texts)
            For Each s In Sheet
                Merged(s.Key) = s.Value
            Next
            Assert.Equal(Merged.OrderBy(Function(s) s.Key), Import(Filename).OrderBy(Function(s) s.Key))
        End Using
    End Sub

    ''' <summary>
    ''' The files agree with another resource compiler's, both ways.
    ''' </summary>
    <Fact>
    Public Sub ResFilesAgreeWithWindres()
        Using Host As New AddInHost
            ' LANGUAGE 9, 1 and LANGUAGE 7, 1 mean LCIDs 1033 and 1031, because the sublanguage is
            ' multiplied by 1024 and the language is added: 1 * 1024 + 9 = 1033. The RCDATA entry
            ' must not show up among the imported strings.
            Dim Rc = Host.WriteFile("In.rc", "LANGUAGE 9, 1" & vbLf & "STRINGTABLE" & vbLf & "BEGIN" & vbLf & "  17 ""Seventeen""" & vbLf & "  300 ""Three hundred""" & vbLf & "END" & vbLf &
                                             "LANGUAGE 7, 1" & vbLf & "STRINGTABLE" & vbLf & "BEGIN" & vbLf & "  1 ""Eins""" & vbLf & "END" & vbLf & "5 RCDATA { ""raw"" }" & vbLf)
            Windres(Rc, IO.Path.Combine(Host.Folder, "In.res"))
            Assert.Equal({"1031 1 Eins", "1033 17 Seventeen", "1033 300 Three hundred"},
                         Import(IO.Path.Combine(Host.Folder, "In.res")).Select(Function(s) s.Key.Item1 & " " & s.Key.Item2 & " " & s.Value).OrderBy(Function(s) s))

            ' In the other direction, windres converts our file back into a script, which must
            ' name both languages and contain every text.
            NewFile(IO.Path.Combine(Host.Folder, "Out.res"), Texts).SaveAsNewFile()
            Windres(IO.Path.Combine(Host.Folder, "Out.res"), IO.Path.Combine(Host.Folder, "Out.rc"))
            Dim Script = IO.File.ReadAllText(IO.Path.Combine(Host.Folder, "Out.rc"))
            Assert.Contains("LANGUAGE 7, 1", Script)
            Assert.Contains("LANGUAGE 9, 1", Script)
            For Each Value In Texts.Values
                Assert.Contains("""" & Value & """", Script)
            Next
        End Using
    End Sub

    Private Shared Sub Windres(ByVal Input As String, ByVal Output As String)
        ' Needs the mingw windres on the PATH. A non-zero exit code fails the test.
        Using p = Process.Start(New ProcessStartInfo("x86_64-w64-mingw32-windres", String.Format("--preprocessor=cpp -i ""{0}"" -o ""{1}""", Input, Output)) With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

End Class
