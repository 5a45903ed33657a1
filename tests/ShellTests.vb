''' <summary>
''' The jobs that rest on the shell stand-in: the combo's folders, a list bound to a folder tree,
''' hidden files, and the click sound on activation.
''' </summary>
Public Class ShellTests
    <Fact>
    Public Sub ComboOffersDesktopMyComputerRootAndHome()
        Using f As New Form, tf As New TestFolder
            Dim b As Browser = Ui.ShowBrowser(f, tf.Root)
            Dim paths As New List(Of String)
            For Each item As ExpComboItem In b.expCB.Items
                paths.Add(item.ShItem.Path)
            Next
            Dim home As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal).Replace("/", "\")
            Assert.Equal("::Desktop", paths(0))
            Assert.Contains(home, paths)
            Dim root As ExpComboItem = CType(b.expCB.Items(paths.IndexOf("\")), ExpComboItem)
            Assert.Equal("::MyComputer", root.Parent.ShItem.Path)

            ' The chosen folder shows its subfolders, then its files; the hidden one only while
            ' hidden files are shown.
            Assert.Equal("alpha,beta,.hidden,a.txt,b.bin,d.txt", Names(b.expLV))
            b.ShowHiddenFiles = False
            b.RefreshBrowser()
            Assert.Equal("alpha,beta,a.txt,b.bin,d.txt", Names(b.expLV))
            b.SelectFolder(0)
            Assert.Equal("My Computer", b.expLV.Items(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ListBoundToTreeFillsOnSelection()
        Using f As New Form, tf As New TestFolder, tree As New ExpTree, list As New ExpList
            list.StartUpColumns = New ExpListColumnType() {ExpListColumnType.Name}
            f.Controls.Add(tree)
            f.Controls.Add(list)
            f.Show()
            list.ExplorerTree = tree
            Dim changes As Integer = 0
            AddHandler list.SelectedFolderChanged, Sub(s As Object, e As EventArgs) changes += 1

            Assert.True(tree.ExpandANode(New CShItem(tf.Root)))
            Assert.Equal("alpha,beta,a.txt,b.bin,d.txt", Names(list))
            File.WriteAllText(tf.PathOf("e.txt"), "e")
            list.RefreshList()
            Assert.Contains("e.txt", Names(list))

            ' Opening a folder of the list goes through the tree.
            list.Items(0).Selected = True
            list.OpenListItems()
            Assert.Equal(tf.PathOf("alpha").Replace("/", "\"), tree.SelectedItem.Path)
            Assert.Equal(0, list.Items.Count)
            Assert.Equal(3, changes)
        End Using
    End Sub

    <Fact>
    Public Sub ActivatingAFilePlaysTheClickWithoutError()
        Using f As New Form, tf As New TestFolder
            Dim b As Browser = Ui.ShowBrowser(f, tf.Root)
            Ui.Activate(b.expLV, "a.txt")
            Assert.Equal(tf.Root.Replace("/", "\"), b.SelectedFolder.ShItem.Path)
        End Using
    End Sub
End Class
