' Reads and rewrites the numeric #define lines of a C resource header. ReadResH gathers every
' "#define NAME number" line into a name-to-value map. UpdateResH renames the header to a .h_old
' backup and copies it back line by line, putting the map's entries, sorted by value, where the
' first numeric define stood. Both show any exception in an error dialog rather than passing it
' on.
Imports System.Text.RegularExpressions

Module ModResH

    ''' <summary>
    ''' Read all numeric ID symbols from "Resource.h".
    ''' </summary>
    ''' <param name="FileName">Name of the file to read.</param>
    ''' <returns>Dictionary containing the name and value of each symbol.</returns>
    Public Function ReadResH(ByVal FileName As String) As Dictionary(Of String, Integer)

        Dim SymbolMap As New Dictionary(Of String, Integer)

        Try
            Dim line As String
            Using sr As New IO.StreamReader(FileName)
                Do
                    line = sr.ReadLine
                    If line IsNot Nothing Then
                        ' Collapsing whitespace lets a tab-aligned line such as "#define
                        ' IDS_OK<tab><tab>101" split into exactly three words. Lines with a
                        ' trailing comment or a hex value fail the test and are skipped.
                        line = Regex.Replace(line.Trim(), "\s+", " ")
                        Dim Words() As String = line.Split({" "c})
                        Dim id As Integer
                        If (Words.Length = 3) AndAlso (Words(0) = "#define") AndAlso (Integer.TryParse(Words(2), id)) Then
                            ' A name defined twice makes Add throw, so reading stops there and the
                            ' map read so far is returned.
                            SymbolMap.Add(Words(1), id)
                        End If
                    End If
                Loop While line IsNot Nothing
            End Using

        Catch ex As Exception
            Using err As New frmError
                err.ShowError(ex, "Unhandled error")
            End Using
        End Try

        Return SymbolMap
    End Function

    ''' <summary>
    ''' Update the Resource.h file.
    ''' </summary>
    ''' <param name="SymbolMap">All symbolic IDs to add</param>
    Public Sub UpdateResH(ByVal FileName As String, ByVal SymbolMap As Dictionary(Of String, Integer))
        Try
            ' Reverse map used to write the entries in value order. Two symbols with one value
            ' make Add throw here, before the backup, so the header is left unchanged.
            Dim ValueSymbolMap As New Dictionary(Of Integer, String)
            For Each symbol In SymbolMap.Keys
                ValueSymbolMap.Add(SymbolMap(symbol), symbol)
            Next

            ' Backup the existing "resource.h" file
            FileName = IO.Path.GetFullPath(FileName)
            ' For example, C:\proj\Resource.h is moved to C:\proj\Resource.h_old, and an old
            ' read-only backup is made writable so Delete succeeds.
            Dim BackupName As String = IO.Path.GetDirectoryName(FileName) & "\" & IO.Path.GetFileNameWithoutExtension(FileName) & ".h_old"
            If IO.File.Exists(BackupName) Then
                IO.File.SetAttributes(BackupName, IO.FileAttributes.Normal)
                IO.File.Delete(BackupName)
            End If
            IO.File.Move(FileName, BackupName)

            Dim line As String
            Dim NewLine As String
            Dim WriteLine As Boolean
            Dim FirstDefine As Boolean
            Dim value As Long
            Dim blanks As Long
            Using sr As New IO.StreamReader(BackupName)
                Using sw As New IO.StreamWriter(FileName, False, System.Text.Encoding.UTF8)

                    FirstDefine = False

                    Do
                        line = sr.ReadLine
                        If line IsNot Nothing Then
                            WriteLine = True

                            Dim Words() As String = Regex.Replace(line.Trim(), "\s+", " ").Split({" "c})
                            Dim id As Integer
                            If (Words.Length = 3) AndAlso (Words(0) = "#define") AndAlso (Integer.TryParse(Words(2), id)) Then
                                ' The sorted block is written once, in place of the first numeric
                                ' define. A header with no such line gets none of the map's
                                ' entries.
                                If Not FirstDefine Then
                                    ' Write all #define lines
                                    For Each value In ValueSymbolMap.Keys.ToList().OrderBy(Function(x) x)
                                        Dim symbol = ValueSymbolMap(CInt(value))
                                        ' Aligns the values: a 9-character name gets 23 spaces, so
                                        ' its value starts at character 41. Names of 32 or more
                                        ' characters still get one space.
                                        blanks = 32 - Len(symbol)
                                        If blanks < 1 Then blanks = 1
                                        NewLine = String.Format("#define {0}{1}{2}", symbol, New String(" "c, CInt(blanks)), value)
                                        sw.WriteLine(NewLine)
                                    Next

                                    FirstDefine = True

                                End If

                                ' Old defines named in the map are dropped, since the block
                                ' already holds them. Other lines, including defines not in the
                                ' map, are copied.
                                If SymbolMap.ContainsKey(Words(1)) Then
                                    WriteLine = False
                                End If
                            End If

                            If WriteLine Then
                                sw.WriteLine(line)
                            End If

                        End If
                    Loop While line IsNot Nothing

                End Using
            End Using

        Catch ex As Exception
            Using err As New frmError
                err.ShowError(ex, "Unhandled error")
            End Using
        End Try

    End Sub

End Module
