''' <summary>
''' Adds a new Browser to a form, shows the form, and checks that a folder is already selected
''' without the test choosing one.
''' </summary>
Public Class SmokeTests
    <Fact>
    Public Sub BrowserShowsStartFolder()
        Using f As New Form, b As New Browser
            f.Controls.Add(b)
            f.Show()
            Assert.NotNull(b.SelectedFolder)
        End Using
    End Sub
End Class
