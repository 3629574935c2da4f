<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ResxTests

    ''' <summary>
    ''' Wraps the entries in the four resheader elements that mark the text as a resx file for
    ''' ResXResourceReader.
    ''' </summary>
    Private Shared Function Resx(ParamArray Entries() As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><root>" &
            "<resheader name=""resmimetype""><value>text/microsoft-resx</value></resheader>" &
            "<resheader name=""version""><value>2.0</value></resheader>" &
            "<resheader name=""reader""><value>System.Resources.ResXResourceReader, System.Windows.Forms</value></resheader>" &
            "<resheader name=""writer""><value>System.Resources.ResXResourceWriter, System.Windows.Forms</value></resheader>" &
            String.Join("", Entries) & "</root>"
    End Function

    Private Shared Function Data(ByVal Name As String, ByVal Value As String) As String
        ' Value is inserted unescaped, so callers may pass only text that is valid XML content.
        ' xml:space keeps its whitespace.
        Return String.Format("<data name=""{0}"" xml:space=""preserve""><value>{1}</value></data>", Name, Value)
    End Function

    Private Shared Function ReadSet(ByVal Host As AddInHost) As Excel.Worksheet
        ' The neutral file adds a typed Int32 entry, Size, and values starting with an apostrophe
        ' and an equals sign. Excel would otherwise take these as a text prefix and a formula.
        Host.WriteFile("Strings.resx", Resx(Data("Hello", "Hello"), Data("Quote", "'quoted"), Data("Formula", "=1+1"),
                                            "<data name=""Size"" type=""System.Int32, mscorlib""><value>5</value></data>"))
        Host.WriteFile("Strings.de.resx", Resx(Data("Hello", "Hallo"), Data("OnlyDe", "Nur deutsch")))
        Dim Chosen = Host.WriteFile("Strings.fr-FR.resx", Resx(Data("Hello", "Bonjour")))
        ' Only the fr-FR file is passed, yet all three files share the Strings base name. All of
        ' them are expected on the sheet, which is named Strings.
        Host.Invoke("ReadResxAllCulturesInNewWorksheet", Chosen)
        Return Host.Sheet
    End Function

    <Fact>
    Public Sub ReadResxSetGivesOneColumnPerLanguageAndOneRowPerKey()
        Using Host As New AddInHost
            Dim Sheet = ReadSet(Host)
            Assert.Equal("Strings", Sheet.Name)
            Assert.Equal("Symbol", Sheet.Cells(1, 1).Text)
            Dim Column As New Dictionary(Of String, Integer)
            ' Language columns are found by their row-2 tag, so the test does not depend on the
            ' order the files were read in.
            For Col = 2 To 4
                Column(Sheet.Cells(2, Col).Text) = Col
            Next
            ' The neutral column has an empty tag, the title Neutral and LCID 0.
            Assert.Equal({"Neutral", "", "0"}, {Sheet.Cells(1, Column("")).Text, Sheet.Cells(2, Column("")).Text, Sheet.Cells(3, Column("")).Text})
            For Each Tag In {"de", "fr-FR"}
                Dim Culture As New System.Globalization.CultureInfo(Tag)
                Assert.Equal({Culture.DisplayName, CStr(Culture.LCID)}, {Sheet.Cells(1, Column(Tag)).Text, Sheet.Cells(3, Column(Tag)).Text})
            Next

            Dim Row As New Dictionary(Of String, Integer)
            For r = 4 To modExcel.LastRow(Sheet)
                Row.Add(Sheet.Cells(r, 1).Text, r)
            Next
            ' There are exactly four keys, because the Int32 entry Size gets no row.
            Assert.Equal({"Formula", "Hello", "OnlyDe", "Quote"}, Row.Keys.OrderBy(Function(k) k))
            Assert.Equal({"Hello", "Hallo", "Bonjour"}, {Sheet.Cells(Row("Hello"), Column("")).Text, Sheet.Cells(Row("Hello"), Column("de")).Text, Sheet.Cells(Row("Hello"), Column("fr-FR")).Text})
            Assert.Equal("Nur deutsch", Sheet.Cells(Row("OnlyDe"), Column("de")).Text)
            Assert.Equal("", Sheet.Cells(Row("OnlyDe"), Column("")).Text)
            ' Both values stay literal text on the sheet, not a prefix or a formula result.
            Assert.Equal("'quoted", Sheet.Cells(Row("Quote"), Column("")).Text)
            Assert.Equal("=1+1", Sheet.Cells(Row("Formula"), Column("")).Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveResxWritesOneFilePerColumnWithoutEmptyCells()
        Using Host As New AddInHost
            ReadSet(Host)
            ' Emptying the folder first leaves only the files that the save writes.
            For Each f In IO.Directory.GetFiles(Host.Folder)
                IO.File.Delete(f)
            Next
            ' The neutral column goes to Strings.resx, and each other column goes to
            ' Strings.<tag>.resx.
            Host.Invoke("SaveResxAllCulturesCurrentWorksheet", IO.Path.Combine(Host.Folder, "Strings.resx"))

            Dim Read = Function(Name As String)
                           Using Reader As New System.Resources.ResXResourceReader(IO.Path.Combine(Host.Folder, Name))
                               Return Reader.Cast(Of DictionaryEntry).ToDictionary(Function(e) CStr(e.Key), Function(e) CStr(e.Value))
                           End Using
                       End Function
            ' Empty cells give no entry, so OnlyDe is absent from the neutral file and the fr-FR
            ' file holds Hello alone.
            Assert.Equal(New Dictionary(Of String, String) From {{"Hello", "Hello"}, {"Quote", "'quoted"}, {"Formula", "=1+1"}}, Read("Strings.resx"))
            Assert.Equal(New Dictionary(Of String, String) From {{"Hello", "Hallo"}, {"OnlyDe", "Nur deutsch"}}, Read("Strings.de.resx"))
            Assert.Equal(New Dictionary(Of String, String) From {{"Hello", "Bonjour"}}, Read("Strings.fr-FR.resx"))
        End Using
    End Sub

End Class
