Namespace ResFileUtil

    ''' <summary>
    ''' One string of a string table.
    ''' </summary>
    Public Class ResString
        Public Property ResId As UInt32
        Public Property LocaleId As UInt32
        Public Property Text As String
    End Class

    ''' <summary>
    ''' The strings of a .res file, one for each locale and ID. A later Add replaces an earlier
    ''' string of the same locale and ID.
    ''' </summary>
    Public Class ResStringCollection
        ' Sorted by locale, then ID, the order in which the string tables are written.
        Friend ReadOnly Items As New SortedDictionary(Of ULong, ResString)

        Private Shared Function Key(ByVal LocaleId As UInt32, ByVal ResId As UInt32) As ULong
            Return (CULng(LocaleId) << 32) Or ResId
        End Function

        Public Sub Add(ByVal Str As ResString)
            Items(Key(Str.LocaleId, Str.ResId)) = Str
        End Sub

        ''' <summary>
        ''' Every ID found in any locale, ascending.
        ''' </summary>
        Public ReadOnly Property ResIds As List(Of UInt32)
            Get
                Return Items.Values.Select(Function(s) s.ResId).Distinct().OrderBy(Function(id) id).ToList()
            End Get
        End Property

        ''' <summary>
        ''' Every locale, ascending, as the items are sorted by locale first.
        ''' </summary>
        Public ReadOnly Property Locales As List(Of UInt32)
            Get
                Return Items.Values.Select(Function(s) s.LocaleId).Distinct().ToList()
            End Get
        End Property

        Public Function GetByLocaleAndResId(ByVal LocaleId As UInt32, ByVal ResId As UInt32) As ResString
            Dim Str As ResString = Nothing
            Items.TryGetValue(Key(LocaleId, ResId), Str)
            Return Str
        End Function
    End Class

    ''' <summary>
    ''' Reads and writes the string tables of a Win32 binary resource (.res) file.
    ''' </summary>
    Public Class ResFile
        Private Const RT_STRING As Integer = 6

        Public Property Filename As String
        Public ReadOnly Property Strings As New ResStringCollection

        ''' <summary>
        ''' One resource of the file: its header and data as read, with the TYPE and NAME ordinals
        ''' (-1 for a name) and the language that the header holds.
        ''' </summary>
        Private Class ResEntry
            Public Header As Byte()
            Public Data As Byte()
            Public TypeId As Integer
            Public NameId As Integer
            Public LanguageId As UInt16
        End Class

        ''' <summary>
        ''' Adds every non-empty string of every string table in Filename to Strings.
        ''' </summary>
        Public Sub Import()
            For Each Entry In ReadEntries().Where(Function(e) e.TypeId = RT_STRING)
                AddStrings(Entry, Strings)
            Next
        End Sub

        ''' <summary>
        ''' Writes Filename afresh with the string tables of Strings only.
        ''' </summary>
        Public Sub SaveAsNewFile()
            Using bw As New IO.BinaryWriter(IO.File.Create(Filename))
                ' Every .res file begins with an empty entry.
                WriteEntry(bw, 0, 0, 0, 0, New Byte() {})
                WriteStringTables(bw, Strings)
            End Using
        End Sub

        ''' <summary>
        ''' Writes Filename again: its other resources are kept as they are and its string tables
        ''' are replaced by those of Strings. With PreserveAll, a string of the file that Strings
        ''' lacks is kept too.
        ''' </summary>
        Public Sub Export(ByVal PreserveAll As Boolean)
            Dim Entries = ReadEntries()
            Dim NewStrings As New ResStringCollection
            If PreserveAll Then
                For Each Entry In Entries.Where(Function(e) e.TypeId = RT_STRING)
                    AddStrings(Entry, NewStrings)
                Next
            End If
            For Each Str As ResString In Strings.Items.Values
                NewStrings.Add(Str)
            Next

            Using bw As New IO.BinaryWriter(IO.File.Create(Filename))
                For Each Entry In Entries.Where(Function(e) e.TypeId <> RT_STRING)
                    bw.Write(Entry.Header)
                    bw.Write(Entry.Data)
                    Pad(bw)
                Next
                WriteStringTables(bw, NewStrings)
            End Using
        End Sub

        Private Function ReadEntries() As List(Of ResEntry)
            Dim Entries As New List(Of ResEntry)
            Using br As New IO.BinaryReader(IO.File.OpenRead(Filename))
                While br.BaseStream.Position < br.BaseStream.Length
                    Dim DataSize = br.ReadUInt32()
                    Dim HeaderSize = br.ReadUInt32()
                    br.BaseStream.Position -= 8
                    Dim Entry As New ResEntry With {.Header = br.ReadBytes(CInt(HeaderSize)), .Data = br.ReadBytes(CInt(DataSize))}
                    Dim Pos As Integer = 8
                    Entry.TypeId = ReadId(Entry.Header, Pos)
                    Entry.NameId = ReadId(Entry.Header, Pos)
                    ' DataVersion and MemoryFlags stand between the aligned names and the language.
                    Entry.LanguageId = BitConverter.ToUInt16(Entry.Header, ((Pos + 3) And Not 3) + 6)
                    Entries.Add(Entry)
                    br.BaseStream.Position = (br.BaseStream.Position + 3) And Not 3
                End While
            End Using
            Return Entries
        End Function

        ''' <summary>
        ''' Reads a TYPE or NAME at Pos and moves Pos past it: &amp;HFFFF and an ordinal, or a
        ''' zero-terminated UTF-16 name, which gives -1.
        ''' </summary>
        Private Shared Function ReadId(ByVal Header As Byte(), ByRef Pos As Integer) As Integer
            If BitConverter.ToUInt16(Header, Pos) = &HFFFF Then
                Pos += 4
                Return BitConverter.ToUInt16(Header, Pos - 2)
            End If
            Do
                Pos += 2
            Loop While BitConverter.ToUInt16(Header, Pos - 2) <> 0
            Return -1
        End Function

        ''' <summary>
        ''' A string table holds the 16 strings of IDs (NAME - 1) * 16 to (NAME - 1) * 16 + 15,
        ''' each a length in characters and the UTF-16 characters; an absent string has length 0.
        ''' </summary>
        Private Shared Sub AddStrings(ByVal Entry As ResEntry, ByVal Target As ResStringCollection)
            Dim Pos As Integer = 0
            For i As Integer = 0 To 15
                Dim Length As Integer = BitConverter.ToUInt16(Entry.Data, Pos)
                If Length > 0 Then
                    Target.Add(New ResString With {.ResId = CUInt((Entry.NameId - 1) * 16 + i),
                                                   .LocaleId = Entry.LanguageId,
                                                   .Text = System.Text.Encoding.Unicode.GetString(Entry.Data, Pos + 2, Length * 2)})
                End If
                Pos += 2 + Length * 2
            Next
        End Sub

        ''' <summary>
        ''' Writes one string table for each locale and block of 16 IDs.
        ''' </summary>
        Private Shared Sub WriteStringTables(ByVal bw As IO.BinaryWriter, ByVal Source As ResStringCollection)
            For Each Table In Source.Items.Values.GroupBy(Function(s) Tuple.Create(s.LocaleId, s.ResId \ 16UI))
                Dim Data As New IO.MemoryStream
                Using dw As New IO.BinaryWriter(Data)
                    For i As UInt32 = 0 To 15
                        Dim Str = Source.GetByLocaleAndResId(Table.Key.Item1, Table.Key.Item2 * 16UI + i)
                        Dim Chars As String = If(Str Is Nothing, "", Str.Text)
                        dw.Write(CUShort(Chars.Length))
                        dw.Write(System.Text.Encoding.Unicode.GetBytes(Chars))
                    Next
                End Using
                ' &H1030 marks a string table moveable, pure and discardable, as resource compilers do.
                WriteEntry(bw, RT_STRING, CInt(Table.Key.Item2) + 1, Table.Key.Item1, &H1030US, Data.ToArray())
            Next
        End Sub

        ''' <summary>
        ''' Writes an entry with ordinal TYPE and NAME, so its header is 32 bytes.
        ''' </summary>
        Private Shared Sub WriteEntry(ByVal bw As IO.BinaryWriter, ByVal TypeId As Integer, ByVal NameId As Integer, ByVal LanguageId As UInt32, ByVal MemoryFlags As UInt16, ByVal Data As Byte())
            bw.Write(CUInt(Data.Length))
            bw.Write(32UI)
            bw.Write(&HFFFFUS)
            bw.Write(CUShort(TypeId))
            bw.Write(&HFFFFUS)
            bw.Write(CUShort(NameId))
            bw.Write(0UI)                   ' DataVersion
            bw.Write(MemoryFlags)
            bw.Write(CUShort(LanguageId))
            bw.Write(0UI)                   ' Version
            bw.Write(0UI)                   ' Characteristics
            bw.Write(Data)
            Pad(bw)
        End Sub

        Private Shared Sub Pad(ByVal bw As IO.BinaryWriter)
            While bw.BaseStream.Position Mod 4 <> 0
                bw.Write(CByte(0))
            End While
        End Sub
    End Class

End Namespace
