Public Class SmokeTests
    <Fact>
    Public Sub Starts()
        Using Host As New AddInHost
            Assert.Equal("Sheet1", Host.Sheet.Name)
        End Using
    End Sub
End Class
