' Shows an exception in a modal dialog and lets the user save or email a plain-text report of it.
' ShowErrorDialog creates a dialog and calls ShowError, which stores the exception and extra text
' in fields, fills the labels and blocks in ShowDialog. While it is open, the button handlers read
' those fields through ReportString. For missing-file and bad-image exceptions, the failing file
' name is added to the extra text, and the report also gets the load log.
Partial Friend Class frmError
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set by ShowError and read by ReportString, so a report can only be built after ShowError has
    ''' run.
    ''' </summary>
    Private mExc As Exception
    Private mInfo As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The form is disposed once the modal dialog closes, since ShowError blocks until then.
    ''' </summary>
    Public Shared Sub ShowErrorDialog(ByVal ex As Exception, Optional ByVal AdditionalInfo As String = "")
        Using dlg As New frmError
            dlg.ShowError(ex, AdditionalInfo)
        End Using
    End Sub
    Public Sub ShowError(ByVal Exc As Exception, Optional ByVal AdditionalInfo As String = "")
        mExc = Exc
        mInfo = AdditionalInfo

        If TypeOf Exc Is System.IO.FileNotFoundException Then
            Dim fex As System.IO.FileNotFoundException = CType(Exc, System.IO.FileNotFoundException)
            ' Adds a line break only when the caller gave info: "Loading" becomes "Loading", CRLF,
            ' "File: x.dll", while empty info becomes just "File: x.dll".
            If mInfo.Length > 0 Then
                mInfo &= vbCrLf
            End If
            mInfo &= String.Format("File: {0}", fex.FileName)
        ElseIf TypeOf Exc Is BadImageFormatException Then
            Dim bex As BadImageFormatException = CType(Exc, BadImageFormatException)
            If mInfo.Length > 0 Then
                mInfo &= vbCrLf
            End If
            mInfo &= String.Format("File: {0}", bex.FileName)
        End If

        lblVersion.Text = VersionString
        lblInfo.Text = mInfo
        lblDescription.Text = Exc.Message
        txtStackTrace.Text = Exc.StackTrace
        lblException.Text = Exc.GetType.ToString
        ' Modal: this returns only after Continue or the close box dismisses the form.
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Builds the text that the Report and Email buttons save or send. The type-specific tail adds
    ''' Source and FusionLog, which no label shows.
    ''' </summary>
    Private Function ReportString() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("Error in Excel Resx" & vbNewLine)
        sb.Append("Date:        " & Now & vbNewLine)
        sb.Append("Version:     " & VersionString & vbNewLine)
        sb.Append("Exception:   " & mExc.GetType.ToString & vbNewLine)
        sb.Append(vbNewLine)
        sb.Append("Description:" & vbNewLine)
        sb.Append(vbNewLine)
        sb.Append(mExc.Message & vbNewLine)

        sb.Append(vbNewLine)
        sb.Append("Additional Info:" & vbNewLine)
        sb.Append(vbNewLine)
        sb.Append(mInfo & vbNewLine)

        sb.Append(vbNewLine)
        sb.Append("Stack Trace:" & vbNewLine)
        sb.Append(vbNewLine)
        sb.Append(mExc.StackTrace & vbNewLine)
        If TypeOf mExc Is System.IO.FileNotFoundException Then
            sb.Append("FileNotFoundException:" & vbNewLine)
            Dim fex As System.IO.FileNotFoundException = CType(mExc, System.IO.FileNotFoundException)
            sb.Append("FileName: " & fex.FileName & vbNewLine)
            sb.Append("Source:   " & fex.Source & vbNewLine)
            sb.Append("FusionLog: " & vbNewLine)
            sb.Append(fex.FusionLog & vbNewLine)
        ElseIf TypeOf mExc Is BadImageFormatException Then
            sb.Append("BadImageFormatException:" & vbNewLine)
            Dim bex As BadImageFormatException = CType(mExc, BadImageFormatException)
            sb.Append("FileName: " & bex.FileName & vbNewLine)
            sb.Append("Source:   " & bex.Source & vbNewLine)
            sb.Append("FusionLog: " & vbNewLine)
            sb.Append(bex.FusionLog & vbNewLine)
        End If
        Return sb.ToString
    End Function

    Private Sub btContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btContinue.Click
        Me.Close()
    End Sub

    Private Sub btReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btReport.Click
        Dim saveFileDialog As New System.Windows.Forms.SaveFileDialog()
        saveFileDialog.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
        saveFileDialog.FilterIndex = 1
        saveFileDialog.RestoreDirectory = True
        saveFileDialog.FileName = "MlError.txt"

        Try
            If saveFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' OpenFile creates or truncates the chosen file. A failure here or while writing
                ' is shown in a message box instead of being thrown.
                Dim myStream As System.IO.Stream = saveFileDialog.OpenFile()
                Dim sw As New System.IO.StreamWriter(myStream)
                sw.Write(Me.ReportString)
                sw.Close()
                myStream.Close()
            End If
        Catch Exc As System.Exception
            System.Windows.Forms.MessageBox.Show(String.Format("Error saving report: {0}", Exc.Message))
        End Try
    End Sub

    Private Sub btEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btEmail.Click
        Try
            Dim report As String = Me.ReportString
            Dim address As String = "support@mailhost.example"
            Dim subject As String = "Error in Excel Resx"

            ' Encode the values:
            report = System.Web.HttpUtility.UrlEncode(report)
            ' UrlEncode writes spaces as '+', which a mail client would show literally in a mailto
            ' body, so they become %20. A literal '+' was already encoded as %2B and stays intact.
            report = report.Replace("+", "%20")
            subject = System.Web.HttpUtility.UrlEncode(subject)
            subject = subject.Replace("+", "%20")

            Dim s As String = String.Format("mailto:{0}?subject={1}&body={2}", address, subject, report)
            Dim p As New Process
            p.StartInfo.FileName = s
            ' Shell execution hands the mailto URI to the default mail handler rather than trying
            ' to run it as a program.
            p.StartInfo.UseShellExecute = True
            p.Start()

        Catch Exc As System.Exception
            ' If the mail handler cannot be started, the user is asked to save a report file
            ' instead.
            System.Windows.Forms.MessageBox.Show("Error sending email." & vbNewLine & Exc.Message & vbNewLine & vbNewLine & _
            "Please save the information to a report file and " & vbNewLine & _
            "send it via email to support@mailhost.example", "Excel Resx", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
