' Stand-in for Excel, the program that loads the add-in: it opens an empty workbook holding Sheet1,
' creates the add-in as the add-in runtime would, shows the ribbon's group as labels and buttons (a
' click raises the ribbon button's Click), and shows the active sheet's cells, which can be typed in.
Public Class HostForm
    Inherits Form

    Private ReadOnly mApplication As New Excel.Application
    Private ReadOnly mSheets As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly mGrid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}

    Public Sub New()
        Text = "Excel stand-in"
        Size = New System.Drawing.Size(1000, 600)
        Dim RibbonPanel As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Controls.AddRange({mGrid, mSheets, RibbonPanel})

        ' The add-in runtime hands the Application to the add-in through a service provider.
        Dim Services As New System.ComponentModel.Design.ServiceContainer
        Services.AddService(GetType(Excel.Application), mApplication)
        Dim AddIn As New ExcelResx.ThisAddIn(New Microsoft.Office.Tools.Excel.ApplicationFactory, Services)
        For Each Ribbon In AddIn.Start()
            For Each Group In Ribbon.Tabs.SelectMany(Function(t) t.Groups)
                RibbonPanel.Controls.Add(New Label With {.Text = Group.Label, .AutoSize = True, .Font = New System.Drawing.Font(Font, System.Drawing.FontStyle.Bold)})
                For Each Item In Group.Items
                    Dim RibbonButton = TryCast(Item, Microsoft.Office.Tools.Ribbon.RibbonButton)
                    If RibbonButton Is Nothing Then
                        ' A label shows its text, a separator a bar.
                        RibbonPanel.Controls.Add(New Label With {.Text = If(Item.Label, "|"), .AutoSize = True})
                    Else
                        Dim Button As New Button With {.Text = RibbonButton.Label, .AutoSize = True}
                        AddHandler Button.Click, Sub()
                                                     ' As the add-in runtime does, an error that the add-in lets out is shown.
                                                     Try
                                                         RibbonButton.PerformClick()
                                                     Catch ex As Exception
                                                         MessageBox.Show(ex.Message, "Add-in error")
                                                     End Try
                                                     ShowSheet()
                                                 End Sub
                        RibbonPanel.Controls.Add(Button)
                    End If
                Next
            Next
        Next
        AddHandler mSheets.SelectionChangeCommitted, AddressOf Sheets_SelectionChangeCommitted
        AddHandler mGrid.CellEndEdit, AddressOf Grid_CellEndEdit
        ShowSheet()
    End Sub

    ''' <summary>
    ''' Lists the sheets and shows the active sheet's cells, with room to type beyond the last.
    ''' </summary>
    Private Sub ShowSheet()
        Dim Book = mApplication.ActiveWorkbook
        mSheets.Items.Clear()
        For Each Sheet As Excel.Worksheet In Book.Sheets
            mSheets.Items.Add(Sheet.Name)
        Next
        mSheets.SelectedItem = Book.ActiveSheet.Name

        Dim Cells = Book.ActiveSheet.Cells
        Dim LastRow = Cells.Find("*", Cells(1, 1), SearchOrder:=Excel.XlSearchOrder.xlByRows, SearchDirection:=Excel.XlSearchDirection.xlPrevious)
        Dim LastCol = Cells.Find("*", Cells(1, 1), SearchOrder:=Excel.XlSearchOrder.xlByColumns, SearchDirection:=Excel.XlSearchDirection.xlPrevious)
        Dim RowCount = If(LastRow Is Nothing, 0, LastRow.Row) + 20
        Dim ColCount = If(LastCol Is Nothing, 0, LastCol.Column) + 5

        mGrid.Rows.Clear()
        mGrid.Columns.Clear()
        For Col = 1 To ColCount
            mGrid.Columns.Add("C" & Col, If(Col <= 26, ChrW(64 + Col), CStr(Col)))
        Next
        mGrid.Rows.Add(RowCount)
        For Row = 1 To RowCount
            mGrid.Rows(Row - 1).HeaderCell.Value = CStr(Row)
            For Col = 1 To ColCount
                mGrid(Col - 1, Row - 1).Value = Cells(Row, Col).Text
            Next
        Next
    End Sub

    Private Sub Sheets_SelectionChangeCommitted(sender As Object, e As EventArgs)
        For Each Sheet As Excel.Worksheet In mApplication.ActiveWorkbook.Sheets
            If Sheet.Name = CStr(mSheets.SelectedItem) Then Sheet.Activate()
        Next
        ShowSheet()
    End Sub

    Private Sub Grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Dim Cells = mApplication.ActiveWorkbook.ActiveSheet.Cells
        Cells(e.RowIndex + 1, e.ColumnIndex + 1) = mGrid(e.ColumnIndex, e.RowIndex).Value
        mGrid(e.ColumnIndex, e.RowIndex).Value = Cells(e.RowIndex + 1, e.ColumnIndex + 1).Text
    End Sub

    <STAThread>
    Public Shared Sub Main()
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.Run(New HostForm)
    End Sub

End Class
