Imports ExplorerControls
Imports ShellStandIn

''' <summary>
''' Shows one Browser in a window. Given a folder path as its argument, it shows that folder first.
''' </summary>
Module Program
    <STAThread()> _
    Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Dim form As New Form
        form.Text = "ExplorerControls"
        form.Size = New Size(640, 480)
        Dim browser As New Browser
        browser.Dock = DockStyle.Fill
        form.Controls.Add(browser)
        If args.Length > 0 Then
            AddHandler form.Load, Sub(sender As Object, e As EventArgs) browser.SelectFolder(New CShItem(args(0)))
        End If
        Application.Run(form)
    End Sub
End Module
