''' <summary>
''' The Save .res dialog: the file, the languages and the save option.
''' </summary>
Public Class SaveResView
    Private ReadOnly mModel As SaveResViewModel

    ''' <summary>
    ''' The text box is filled here and copied back only in OK_Click, so a cancelled dialog leaves
    ''' the model's FileName unchanged.
    ''' </summary>
    Public Sub New(ByVal Model As SaveResViewModel)
        InitializeComponent()
        mModel = Model
        DataContext = Model
        txtFileName.Text = Model.FileName
    End Sub

    Private Sub Browse_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim sfd As New Microsoft.Win32.SaveFileDialog With {
            .Title = "Select .res file",
            .DefaultExt = "res",
            .Filter = "Binary resource files (*.res)|*.res|All Files (*.*)|*.*",
            .FileName = txtFileName.Text}
        ' ShowDialog gives a nullable Boolean, and only True takes the chosen path, so cancelling
        ' keeps the typed name.
        If sfd.ShowDialog(Me) = True Then
            txtFileName.Text = sfd.FileName
        End If
    End Sub

    Private Sub OK_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        mModel.FileName = txtFileName.Text
        ' PreserveNonStrings is tested first, and with neither option checked the choice is
        ' NewFile.
        If rbPreserveNonStrings.IsChecked Then
            mModel.SaveOption = ExcelResxRibbon.enumSaveOptions.PreserveNonStrings
        ElseIf rbPreserveAll.IsChecked Then
            mModel.SaveOption = ExcelResxRibbon.enumSaveOptions.PreserveAll
        Else
            mModel.SaveOption = ExcelResxRibbon.enumSaveOptions.NewFile
        End If
        ' Closes the dialog, so its ShowDialog returns True.
        DialogResult = True
    End Sub
End Class
