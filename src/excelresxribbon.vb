' Excel ribbon add-in code that moves localized string tables between a worksheet and .resx sets,
' binary .res files and .rc scripts with their symbol header. The .resx and .res importers lay out
' the sheet the same way. Column A holds the key or numeric ID, and each later column is one
' culture, with its display name in row 1, IETF tag in row 2 and LCID in row 3 (0 for neutral);
' data starts at row 4. The .resx and .res exporters read that layout back from the active sheet,
' so row 3 and column A must keep it. The two file-name regexes are shared by the resx open and
' save paths to split a name into base name and culture, and each button handler sends any
' exception to the error form instead of letting it reach Excel.
Partial Public Class ExcelResxRibbon
    ''' <summary>
    ''' Chooses how btSaveResFile_Click writes the .res file: NewFile calls SaveAsNewFile,
    ''' PreserveNonStrings calls Export(False) and PreserveAll calls Export(True).
    ''' </summary>
    Public Enum enumSaveOptions
        NewFile
        PreserveNonStrings
        PreserveAll
    End Enum

    ''' <summary>
    ''' Neutral file name pattern: the base name may contain no dot, so "Strings.resx" matches with
    ''' basename "Strings", while a name with another dot before ".resx" falls through to the
    ''' culture pattern.
    ''' </summary>
    Private mRegExNeutralResx As New System.Text.RegularExpressions.Regex("^(?<basename>[^\.]*)\.resx$", Text.RegularExpressions.RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Culture file name pattern, greedy, unanchored and case-insensitive: "Strings.de-DE.resx"
    ''' gives basename "Strings" and culture "de-DE". A plain "Strings.resx" has only one dot and
    ''' does not match, so the folder scan never reads the neutral file a second time.
    ''' </summary>
    Private mRegExCultureResx As New System.Text.RegularExpressions.Regex("(?<basename>.*)\.(?<culture>[a-z\-]*)\.resx", Text.RegularExpressions.RegexOptions.IgnoreCase)

    ''' <summary>
    ''' Lets the user pick an existing .resx file and loads it, together with its sibling culture
    ''' files, into one sheet; a cancelled dialog leaves FileName Nothing and nothing happens.
    ''' </summary>
    Private Sub btOpenResxFile_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btOpenResxFile.Click
        Try
            Dim ofd As New Windows.Forms.OpenFileDialog
            Dim FileName As String = Nothing

            With ofd
                .Title = "Select .resx file"
                .DefaultExt = "resx"
                .Filter = ".NET resource files (*.resx)|*.resx|All Files (*.*)|*.*"
                .CheckFileExists = True
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    FileName = .FileName
                End If
            End With

            If Not String.IsNullOrEmpty(FileName) Then
                ReadResxAllCulturesInNewWorksheet(FileName)
            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' The chosen name only supplies the folder and base name; every culture column of the active
    ''' sheet is written beside it, overwriting files already there.
    ''' </summary>
    Private Sub btSaveResxFile_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btSaveResxFile.Click
        Try
            Dim sfd As New Windows.Forms.SaveFileDialog
            Dim FileName As String = Nothing

            With sfd
                .Title = "Select .resx file"
                .DefaultExt = "resx"
                .Filter = ".NET resource files (*.resx)|*.resx|All Files (*.*)|*.*"
                If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                    FileName = .FileName
                End If
            End With

            If Not String.IsNullOrEmpty(FileName) Then
                SaveResxAllCulturesCurrentWorksheet(FileName)
            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Imports the string table of a binary .res file, with one row per resource ID and one column
    ''' per locale.
    ''' </summary>
    Private Sub btOpenResFile_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btOpenResFile.Click
        Try
            Dim ofd As New Windows.Forms.OpenFileDialog
            Dim FileName As String = Nothing

            With ofd
                .Title = "Select .res file"
                .DefaultExt = "res"
                .Filter = "Binary resource files (*.res)|*.res|All Files (*.*)|*.*"
                .CheckFileExists = True
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    FileName = .FileName
                End If
            End With

            If Not String.IsNullOrEmpty(FileName) Then
                Dim res As New ResFileUtil.ResFile
                res.Filename = FileName

                res.Import()
                Dim ResxSheet As Microsoft.Office.Interop.Excel.Worksheet
                ResxSheet = GetWorksheetForFileName(FileName)
                ResxSheet.Cells(1, 1) = "ID"
                ResxSheet.Columns(1).ColumnWidth = 8
                ResxSheet.Columns(1).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft

                ' We want to save the Ids as numbers, so that when we add them later it makes sense
                ' Different locales may have different sets of IDs, but we need a common superset.
                Dim resIds = res.Strings.ResIds
                ' IDs start at row 4 because rows 1 to 3 hold the locale header, the same layout
                ' the resx importer writes.
                Dim NextFreeRow As Integer = 4
                For Each ResId In resIds
                    ResxSheet.Cells(NextFreeRow, 1) = ResId
                    NextFreeRow += 1
                Next

                Dim locales = res.Strings.Locales
                Dim NextFreeCol As Integer = 2
                For Each LocaleId As UInt32 In locales
                    ' Locale 0 is shown as "Neutral" with an empty tag and 0 in row 3, matching
                    ' the neutral .resx column. Any other value goes through CultureInfo by LCID,
                    ' which throws for an unknown LCID and ends the import in the error dialog.
                    If LocaleId = 0 Then
                        ResxSheet.Cells(1, NextFreeCol) = "Neutral"
                        ResxSheet.Cells(2, NextFreeCol) = ""
                        ResxSheet.Cells(3, NextFreeCol) = LocaleId
                    Else
                        Dim ci As New System.Globalization.CultureInfo(Convert.ToInt32(LocaleId))

                        ResxSheet.Cells(1, NextFreeCol) = ci.DisplayName
                        ResxSheet.Cells(2, NextFreeCol) = ci.IetfLanguageTag
                        ResxSheet.Cells(3, NextFreeCol) = ci.LCID
                    End If

                    ResxSheet.Cells(3, NextFreeCol).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                    ResxSheet.Columns(NextFreeCol).ColumnWidth = 50

                    ' Rows are walked in the same resIds order used for column A, and NextFreeRow
                    ' advances even when a locale lacks a string, so each value lands on its ID's
                    ' row. With IDs 101 and 102 and a locale that only has 102, row 4 stays empty
                    ' and row 5 is filled.
                    NextFreeRow = 4
                    For Each ResId As UInt32 In resIds
                        Dim ResStr As ResFileUtil.ResString = res.Strings.GetByLocaleAndResId(LocaleId, ResId)
                        If Not (ResStr Is Nothing) Then
                            Dim txt As String = ResStr.Text
                            ' Excel would eat a leading apostrophe as a text prefix or read a
                            ' leading equals sign as a formula. One extra apostrophe makes Excel
                            ' keep the rest as literal text, so the cell's Text equals the
                            ' resource string.
                            If txt.StartsWith("'") OrElse txt.StartsWith("=") Then
                                txt = "'" & txt
                            End If
                            ' Text format stops Excel from turning number-like or date-like
                            ' strings into numbers or dates.
                            ResxSheet.Cells(NextFreeRow, NextFreeCol).NumberFormat = "@"
                            ResxSheet.Cells(NextFreeRow, NextFreeCol) = txt
                        End If
                        NextFreeRow += 1
                    Next

                    NextFreeCol += 1

                Next

            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Builds a .res export from the active sheet. Each used column becomes a selectable language,
    ''' and once the dialog is confirmed the strings of every selected column are gathered.
    ''' </summary>
    Private Sub btSaveResFile_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btSaveResFile.Click
        Try
            Dim model = New SaveResViewModel
            Dim wks As Microsoft.Office.Interop.Excel.Worksheet
            wks = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet
            Dim last_row = modExcel.LastRow(wks)
            Dim last_col = modExcel.LastColumn(wks)
            For CurCol As Integer = 2 To last_col
                ' Row 3 of every used column from B onward must hold an LCID written as an
                ' unsigned integer (0 for neutral). Any other text makes Convert throw, and the
                ' whole save ends in the error dialog.
                Dim lcid = Convert.ToUInt32(CStr(wks.Cells(3, CurCol).Text))
                model.AddLanguage(lcid, True, CurCol)
            Next
            ' The default output path is the last one used; it is written back only after a
            ' confirmed save.
            model.FileName = My.Settings.RecentResFile

            Dim view As New SaveResView(model)
            ' ShowDialog returns a nullable Boolean. A cancel or a closed window compares as False
            ' or Nothing, and both skip the save.
            If view.ShowDialog = True Then
                Dim res As New ResFileUtil.ResFile

                res.Filename = model.FileName

                For Each culture As CultureEx In model.Cultures
                    If culture.IsSelected Then
                        For CurRow = 4 To last_row
                            Dim resId As UInt32?
                            Dim resText
                            Try
                                ' Column A must hold a numeric ID; a symbol name or a blank cell
                                ' makes the conversion throw, resId becomes Nothing and the row is
                                ' skipped.
                                resId = Convert.ToUInt32(wks.Cells(CurRow, 1).Text)
                            Catch ex As Exception
                                resId = Nothing
                            End Try
                            resText = wks.Cells(CurRow, culture.Column).Text
                            ' Only rows with both an ID and non-empty text become strings, so
                            ' blank translations are left out for that locale. Row 6 with "205" in
                            ' A and an empty C adds nothing for column C's locale.
                            If resId.HasValue AndAlso Not String.IsNullOrEmpty(resText) Then
                                Dim resStr As New ResFileUtil.ResString

                                resStr.ResId = resId
                                resStr.LocaleId = culture.LocaleId
                                resStr.Text = resText

                                res.Strings.Add(resStr)
                            End If
                        Next
                    End If
                Next

                ' The file is written once, after all selected cultures have been gathered into
                ' res.Strings.
                Select Case model.SaveOption
                    Case enumSaveOptions.NewFile
                        res.SaveAsNewFile()
                    Case enumSaveOptions.PreserveNonStrings
                        res.Export(False)
                    Case enumSaveOptions.PreserveAll
                        res.Export(True)
                End Select
                My.Settings.RecentResFile = model.FileName
            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Loads a resource script, which also needs its symbol header. The header is tried in three
    ''' steps: the binding LookForResourseH reports, then resource.h beside the script, then a file
    ''' the user picks.
    ''' </summary>
    Private Sub btOpenRcFile_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btOpenRcFile.Click
        Try
            Dim ofd As New Windows.Forms.OpenFileDialog
            Dim ResourceFileName As String = Nothing

            With ofd
                .Title = "Select .rc file"
                .DefaultExt = "rc"
                .Filter = "Resource Script Files (*.rc)|*.rc|All Files (*.*)|*.*"
                .CheckFileExists = True
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ResourceFileName = .FileName
                End If
            End With

            If Not String.IsNullOrEmpty(ResourceFileName) Then

                Dim HeaderFileName As String = Nothing

                ' First see if the .rc file in question is already bound to a header
                Dim GotHeaderFile As Boolean = LookForResourseH(ResourceFileName, HeaderFileName)
                If Not GotHeaderFile Then
                    ' No bound header - look in the same directory
                    HeaderFileName = System.IO.Path.Combine(
                        System.IO.Path.GetDirectoryName(ResourceFileName),
                        "resource.h")
                    GotHeaderFile = System.IO.File.Exists(HeaderFileName)
                End If

                If Not GotHeaderFile Then
                    ' Specific resource.h was not found, ask the user for input
                    HeaderFileName = Nothing
                    ' The same dialog object is reused with a new title and filter; cancelling it
                    ' leaves GotHeaderFile False and nothing is read.
                    With ofd
                        .Title = "Select resource.h file"
                        .DefaultExt = "h"
                        .Filter = "Resource Symbol Files (resource.h)|resource.h|Header Files (*.h)|*.h|All Files (*.*)|*.*"
                        .CheckFileExists = True
                        If .ShowDialog = Windows.Forms.DialogResult.OK Then
                            GotHeaderFile = True
                            HeaderFileName = .FileName
                        End If
                    End With
                End If
                If GotHeaderFile Then
                    Dim ResxSheet As Microsoft.Office.Interop.Excel.Worksheet
                    ' The target sheet is named after the script file without its extension and is
                    ' created if missing.
                    ResxSheet = GetWorksheetForFileName(ResourceFileName)
                    ReadRcFile(ResourceFileName, HeaderFileName, ResxSheet)
                End If

            End If
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Writes the active sheet back into an existing .rc file, so an open dialog with
    ''' CheckFileExists is used rather than a save dialog. The header is found in the same three
    ''' steps as the import.
    ''' </summary>
    Private Sub btSaveRcFile_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btSaveRcFile.Click
        Try
            Dim ofd As New Windows.Forms.OpenFileDialog
            Dim ResourceFileName As String = Nothing

            With ofd
                .Title = "Select an existing .rc file to update"
                .DefaultExt = "rc"
                .Filter = "Resource Script Files (*.rc)|*.rc|All Files (*.*)|*.*"
                .CheckFileExists = True
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ResourceFileName = .FileName
                End If
            End With

            If Not String.IsNullOrEmpty(ResourceFileName) Then

                Dim HeaderFileName As String = Nothing

                ' First see if the .rc file in question is already bound to a header
                Dim GotHeaderFile As Boolean = LookForResourseH(ResourceFileName, HeaderFileName)
                If Not GotHeaderFile Then
                    ' No bound header - look in the same directory
                    HeaderFileName = System.IO.Path.Combine(
                        System.IO.Path.GetDirectoryName(ResourceFileName),
                        "resource.h")
                    GotHeaderFile = System.IO.File.Exists(HeaderFileName)
                End If

                If Not GotHeaderFile Then
                    ' Specific resource.h was not found, ask the user for input
                    HeaderFileName = Nothing
                    With ofd
                        .Title = "Select resource.h file"
                        .DefaultExt = "h"
                        .Filter = "Resource Symbol Files (resource.h)|resource.h|Header Files (*.h)|*.h|All Files (*.*)|*.*"
                        .CheckFileExists = True
                        If .ShowDialog = Windows.Forms.DialogResult.OK Then
                            GotHeaderFile = True
                            HeaderFileName = .FileName
                        End If
                    End With
                End If
                If GotHeaderFile Then
                    Dim ResxSheet As Microsoft.Office.Interop.Excel.Worksheet
                    ' Unlike the import, this uses the active sheet, not the sheet named after the
                    ' script.
                    ResxSheet = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet
                    ExportRcFile(ResourceFileName, HeaderFileName, ResxSheet)
                End If

            End If
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Reads a resx file with resources for all locales of the same base name
    ''' into a new worksheet
    ''' </summary>
    ''' <param name="FileName">
    ''' One of the resx files in the set or the neutral version
    ''' </param>
    Private Sub ReadResxAllCulturesInNewWorksheet(FileName As String)

        ' Read files into different rows for the same base name
        ' If a row is defined in multiple files the first file's entry will prevail.
        ' Thus the files to be imported as neutral must go first.

        Dim FileNameOnly As String = System.IO.Path.GetFileName(FileName)
        ' Whichever file of the set is chosen, the patterns reduce it to the base name and the
        ' neutral file name is rebuilt from folder and base name. Picking "Strings.de.resx"
        ' therefore still loads "Strings.resx" first.
        Dim Path As String = System.IO.Path.GetDirectoryName(FileName)

        Dim BaseName As String = Nothing
        Dim NeutralFileName As String = Nothing

        Dim matches As System.Text.RegularExpressions.Match
        Dim LineMap As New Dictionary(Of String, Integer)

        matches = mRegExNeutralResx.Match(FileNameOnly)
        If matches.Success Then
            ' This is the neutral file
            BaseName = matches.Groups("basename").Value
            NeutralFileName = FileName
        Else
            matches = mRegExCultureResx.Match(FileNameOnly)
            If matches.Success Then
                ' is a localised resx file, find the neutral one
                BaseName = matches.Groups("basename").Value
                NeutralFileName = String.Format("{0}\{1}.resx", Path, BaseName)
            Else
                Windows.Forms.MessageBox.Show("This is not a resx file", "ExcelResx", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        End If

        ' BaseName stays Nothing only when neither pattern matched, after the message box has been
        ' shown.
        If BaseName IsNot Nothing Then

            ' Common references

            Dim NextFreeRow As Integer = 4
            ' NextFreeRow and NextFreeCol are passed ByRef, and the same LineMap goes to every
            ' file read. Columns are therefore appended left to right, and rows are shared across
            ' cultures.
            Dim NextFreeCol As Integer = 2

            Dim ResxSheet As Microsoft.Office.Interop.Excel.Worksheet
            ' A sheet already named after the base name is reused, so importing again writes over
            ' the same cells.
            ResxSheet = GetWorksheetForBaseName(BaseName)
            ResxSheet.Cells(1, 1) = "Symbol"

            ' First read the neutral version

            If System.IO.File.Exists(NeutralFileName) Then
                ' The neutral column is written only when the file exists; without it the culture
                ' columns start at B.
                ReadSingleResxFileIntoWorksheet(NeutralFileName, ResxSheet, System.Globalization.CultureInfo.InvariantCulture, LineMap, NextFreeCol, NextFreeRow)
            End If

            ' Now load all culture-specific versions

            For Each FolderFile As String In System.IO.Directory.GetFiles(Path)
                ' Files come in the order Directory.GetFiles returns them, and each matching
                ' culture file adds the next column.
                Dim FolderFileNameOnly = System.IO.Path.GetFileName(FolderFile)
                matches = mRegExCultureResx.Match(FolderFileNameOnly)
                If matches.Success Then
                    ' {Basename}.xx[-xx].resx
                    If String.Compare(matches.Groups("basename").Value, BaseName, True) = 0 Then
                        Dim LanguageCode As String = matches.Groups("culture").Value
                        ' The culture part must be a name CultureInfo knows. Otherwise the
                        ' constructor throws, and the import stops in the error dialog, leaving
                        ' the columns already written.
                        Dim ci As New System.Globalization.CultureInfo(LanguageCode)
                        ReadSingleResxFileIntoWorksheet(FolderFile, ResxSheet, ci, LineMap, NextFreeCol, NextFreeRow)
                    End If
                Else
                    ' Not one of our resx files, do nothing
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Used by ReadResxAllCulturesInNewWorksheet(), not to be called by itself
    ''' </summary>
    Private Sub ReadSingleResxFileIntoWorksheet(FileName As String,
                                                ResxSheet As Microsoft.Office.Interop.Excel.Worksheet,
                                                ci As System.Globalization.CultureInfo,
                                                LineMap As Dictionary(Of String, Integer),
                                                ByRef NextFreeCol As Integer,
                                                ByRef NextFreeRow As Integer)
        Dim RsxReader As System.Resources.IResourceReader
        ' Names of data elements that carry a mimetype attribute are gathered first, so those
        ' nodes are skipped before any value is read.
        Dim SerializedNames As HashSet(Of String) = GetSerializedDataNames(FileName)

        ' UseResXDataNodes makes the enumerator return ResXDataNode wrappers instead of created
        ' values, so the type can be checked before GetValue builds anything.
        RsxReader = New System.Resources.ResXResourceReader(FileName) With {.UseResXDataNodes = True}
        If Not RsxReader Is Nothing Then
            ' The file's column is claimed even if it holds no strings, keeping column order equal
            ' to file order.
            Dim CurCol As Integer = NextFreeCol
            NextFreeCol += 1
            ' A reference comparison with the InvariantCulture instance the caller passes marks
            ' the neutral column. It gets caption "Neutral", an empty tag and LCID 0, as the .res
            ' import does for locale 0.
            If ci Is System.Globalization.CultureInfo.InvariantCulture Then
                ResxSheet.Cells(1, CurCol) = "Neutral"
                ResxSheet.Cells(2, CurCol) = ""
                ResxSheet.Cells(3, CurCol) = 0
            Else
                ResxSheet.Cells(1, CurCol) = ci.DisplayName
                ResxSheet.Cells(2, CurCol) = ci.IetfLanguageTag
                ResxSheet.Cells(3, CurCol) = ci.LCID
            End If
            ResxSheet.Cells(3, CurCol).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
            ResxSheet.Columns(CurCol).ColumnWidth = 50

            Using RsxReader
                Dim renum As System.Collections.IDictionaryEnumerator
                renum = RsxReader.GetEnumerator
                While renum.MoveNext
                    Dim de = CType(renum.Current, System.Collections.DictionaryEntry)
                    Dim node = TryCast(de.Value, System.Resources.ResXDataNode)
                    Dim nodeValue As Object = Nothing
                    If node IsNot Nothing AndAlso Not SerializedNames.Contains(node.Name) Then
                        Dim nodeTypeName As String
                        ' File references report the type they point to; embedded nodes report
                        ' their type name without a type resolver.
                        If node.FileRef IsNot Nothing Then
                            nodeTypeName = node.FileRef.TypeName
                        Else
                            nodeTypeName = node.GetValueTypeName(CType(Nothing, System.ComponentModel.Design.ITypeResolutionService))
                        End If
                        ' Only the part before the first comma of an assembly-qualified name is
                        ' compared, so a fully qualified System.String still counts. Nodes of any
                        ' other type are never read.
                        If nodeTypeName IsNot Nothing AndAlso String.Equals(nodeTypeName.Split(","c)(0).Trim(), "System.String", StringComparison.Ordinal) Then
                            nodeValue = node.GetValue(CType(Nothing, System.ComponentModel.Design.ITypeResolutionService))
                        End If
                    End If
                    If nodeValue IsNot Nothing AndAlso TypeOf nodeValue Is String Then
                        Dim Key As String = CType(de.Key, String)
                        Dim CurRow As Integer

                        ' The first file that has a key fixes its row, and later cultures look the
                        ' key up in LineMap to write into that row. If neutral keys A and B take
                        ' rows 4 and 5, a culture file with B and C writes B into row 5 and gives
                        ' C the new row 6.
                        If LineMap.ContainsKey(Key) Then
                            CurRow = LineMap.Item(Key)
                        Else
                            CurRow = NextFreeRow
                            NextFreeRow += 1
                            LineMap.Add(Key, CurRow)
                            ResxSheet.Cells(CurRow, 1) = Key
                        End If

                        ' Same apostrophe escape as the .res import, so Excel keeps the string
                        ' literally.
                        If nodeValue.StartsWith("'"c) OrElse nodeValue.StartsWith("="c) Then
                            nodeValue = "'"c & nodeValue
                        End If
                        ResxSheet.Cells(CurRow, CurCol).NumberFormat = "@"
                        ResxSheet.Cells(CurRow, CurCol) = nodeValue
                    End If
                End While
            End Using
        End If
    End Sub

    Private Shared Function GetSerializedDataNames(FileName As String) As HashSet(Of String)
        ' Scans the raw XML for data elements with a non-empty mimetype attribute and returns
        ' their names, compared without regard to case. DTD processing is ignored and no resolver
        ' is set, so the scan loads no external entities; elements without a name attribute are
        ' skipped.
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim settings As New System.Xml.XmlReaderSettings With {.DtdProcessing = System.Xml.DtdProcessing.Ignore, .XmlResolver = Nothing}
        Using xr = System.Xml.XmlReader.Create(FileName, settings)
            While xr.Read()
                If xr.NodeType = System.Xml.XmlNodeType.Element AndAlso xr.LocalName = "data" Then
                    Dim name = xr.GetAttribute("name")
                    If name IsNot Nothing AndAlso Not String.IsNullOrEmpty(xr.GetAttribute("mimetype")) Then
                        names.Add(name)
                    End If
                End If
            End While
        End Using
        Return names
    End Function

    ''' <summary>
    ''' Saves the worksheet as resx file
    ''' </summary>
    ''' <param name="FileName">
    ''' The file name of one of the resx files in the set to be saved or of the neutral resx file
    ''' </param>
    ''' <remarks>
    ''' Will overwrite if the files already exist!
    ''' </remarks>
    Private Sub SaveResxAllCulturesCurrentWorksheet(FileName As String)

        ' Only the folder and base name are taken from the chosen file; any culture in its name
        ' plays no part, since each sheet column decides its own output file.
        Dim FileNameOnly As String = System.IO.Path.GetFileName(FileName)
        Dim PathOnly As String = System.IO.Path.GetDirectoryName(FileName)
        Dim matches As System.Text.RegularExpressions.Match

        Dim BaseName As String = Nothing         ' name as in /sheet1/

        matches = mRegExNeutralResx.Match(FileNameOnly)
        If matches.Success Then
            ' This is the neutral file
            BaseName = matches.Groups("basename").Value
        Else
            matches = mRegExCultureResx.Match(FileNameOnly)
            If matches.Success Then
                ' is a localised resx file
                BaseName = matches.Groups("basename").Value
            Else
                Windows.Forms.MessageBox.Show("This is not a resx file", "ExcelResx", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        End If

        If BaseName IsNot Nothing Then
            Dim ResxSheet As Microsoft.Office.Interop.Excel.Worksheet
            ' The active sheet is saved whatever its name, not a sheet looked up by base name.
            ResxSheet = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet

            ' Each column from B up to the last used column that modExcel.LastColumn reports
            ' produces one file.
            Dim LastCol = modExcel.LastColumn(ResxSheet)
            Dim CurCol = 2

            While CurCol <= LastCol
                SaveSingleResxFileFromWorksheet(PathOnly, BaseName, ResxSheet, CurCol)
                CurCol += 1
            End While
        End If

    End Sub
    ''' <summary>
    ''' Saves the contents for one locale to a resx file
    ''' </summary>
    ''' <param name="ResxPath">the path in which the resx file will be saved</param>
    ''' <param name="BaseName">the base name of the files, without language extension</param>
    ''' <param name="ResxSheet">the worksheet containing the source data</param>
    ''' <param name="Col">The column containing the desired locale</param>
    ''' <remarks>
    ''' Will overwrite if the file already exists!
    ''' </remarks>
    Private Sub SaveSingleResxFileFromWorksheet(ResxPath As String,
                                                BaseName As String,
                                                ResxSheet As Microsoft.Office.Interop.Excel.Worksheet,
                                                Col As Integer)

        ' Get culture code
        Dim LanguageCode As String = ResxSheet.Cells(2, Col).Text
        ' Row 2 names the output culture. A column is neutral if its tag or its row 1 caption is
        ' "Neutral" in any case, which covers the empty tag the importers write for the neutral
        ' column.
        Dim CultureCaption As String = ResxSheet.Cells(1, Col).Text
        Dim LastRow = modExcel.LastRow(ResxSheet)

        Dim ResxFileName As String
        If String.Compare(LanguageCode, "Neutral", True) = 0 OrElse String.Compare(CultureCaption, "Neutral", True) = 0 Then
            ResxFileName = String.Format("{0}\{1}.resx", ResxPath, BaseName)
        Else
            ' Base "Strings" with tag "de-DE" gives "Strings.de-DE.resx" in the chosen folder.
            ResxFileName = String.Format("{0}\{1}.{2}.resx", ResxPath, BaseName, LanguageCode)
        End If

        ' The writer creates or overwrites the target file, and Generate writes the XML only after
        ' all resources have been added.
        Dim RsxWriter As New System.Resources.ResXResourceWriter(ResxFileName)
        Dim CurName As String
        Dim CurValue As String

        Using RsxWriter

            ' Key and value come from the cells' displayed Text, which leaves out Excel's
            ' apostrophe prefix, so values escaped on import come back unchanged. Rows with an
            ' empty key or an empty value are not written, so untranslated cells are absent from
            ' that culture's file.
            Dim CurRow = 4
            While CurRow <= LastRow
                CurName = ResxSheet.Cells(CurRow, 1).Text
                CurValue = ResxSheet.Cells(CurRow, Col).Text
                If Not (String.IsNullOrEmpty(CurName) OrElse String.IsNullOrEmpty(CurValue)) Then
                    RsxWriter.AddResource(CurName, CurValue)
                End If
                CurRow += 1
            End While
            RsxWriter.Generate()
            RsxWriter.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Only the last extension is removed, so "Strings.de.rc" gives a sheet named "Strings.de".
    ''' </summary>
    Private Function GetWorksheetForFileName(FileName As String) As Microsoft.Office.Interop.Excel.Worksheet
        ' Return a new or existing worksheet with the base name of the given FileName. FileName does
        ' not need to exist
        Return GetWorksheetForBaseName(System.IO.Path.GetFileNameWithoutExtension(FileName))
    End Function

    ''' <summary>
    ''' Looks for a sheet whose name equals BaseName, ignoring case, and otherwise adds a new sheet
    ''' with that name. A name Excel does not accept makes the assignment throw, and the caller's
    ''' error dialog reports it.
    ''' </summary>
    Private Function GetWorksheetForBaseName(BaseName As String) As Microsoft.Office.Interop.Excel.Worksheet
        Dim wb As Microsoft.Office.Interop.Excel.Workbook
        wb = Globals.ThisAddIn.Application.ActiveWorkbook
        Dim ResxSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        For Each Sheet As Microsoft.Office.Interop.Excel.Worksheet In wb.Sheets
            If (StrComp(Sheet.Name, BaseName, vbTextCompare) = 0) Then
                ResxSheet = Sheet
                Exit For
            End If
        Next
        If (ResxSheet Is Nothing) Then
            ResxSheet = wb.Worksheets.Add
            ResxSheet.Name = BaseName
        End If
        Return ResxSheet
    End Function

    ''' <summary>
    ''' Opens the help page; UseShellExecute hands the address to the operating system, so its
    ''' default handler opens it instead of treating it as a program to run.
    ''' </summary>
    Private Sub btHelp_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btHelp.Click
        Try
            Dim p As New System.Diagnostics.Process()
            p.StartInfo.FileName = "https://solritec.com/tiki/tiki-index.php?page=ExcelResource"
            p.StartInfo.UseShellExecute = True
            p.Start()
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

End Class
