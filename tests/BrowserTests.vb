Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' The Browser's jobs, driven through its public members, its buttons and its combo.
''' </summary>
Public Class BrowserTests
    Private Const KeyRoot As String = "Software\ExplorerControlsTests"

    ''' <summary>
    ''' Runs the folder string through CShItem, so the expected value has the same form as the Path
    ''' the Browser reports for its selected folder.
    ''' </summary>
    Private Shared Function PathOf(ByVal folder As String) As String
        Return New CShItem(folder).Path
    End Function

    ''' <summary>
    ''' Texts of the Browser's list items in shown order; the tests compare whole arrays, so order
    ''' counts as much as content.
    ''' </summary>
    Private Shared Function Names(ByVal b As Browser) As String()
        Dim s As New List(Of String)
        For Each item As ExpListItem In b.ListViewItems
            s.Add(item.Text)
        Next
        Return s.ToArray()
    End Function

    Private Shared Sub Click(ByVal button As Control)
        Ui.Raise(button, "OnClick", EventArgs.Empty)
    End Sub

    ' Ends a label edit as the list view does: the item takes the new label unless it is cancelled.
    Private Shared Sub Edit(ByVal b As Browser, ByVal name As String, ByVal newName As String)
        ' The index comes from the shown names; a name that isn't listed gives -1, so callers must
        ' pass a listed name.
        Dim e As New LabelEditEventArgs(Array.IndexOf(Names(b), name), newName)
        Ui.Raise(b.expLV, "OnAfterLabelEdit", e)
        ' The test sets the new text itself only when the Browser's AfterLabelEdit handler left
        ' CancelEdit False, so a refused rename keeps the old text on screen as well as on disk.
        If Not e.CancelEdit Then b.ListViewItems(e.Item).Text = newName
    End Sub

    <Fact>
    Public Sub ComboChoicesFillTheListAndTheButtonsWalkTheHistory()
        Using t As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, t.Root)
            b.BuildCombo(New CShItem(t.Root))
            ' Two combo choices are two navigations (root to alpha, then beta, whose only item is
            ' c.txt), so Back has history and Forward has none yet.
            b.expCB.SelectedIndex = 1
            b.expCB.SelectedIndex = 2
            Assert.Equal(New String() {"c.txt"}, Names(b))
            Assert.True(b.btnBack.Enabled)
            Assert.False(b.btnFoward.Enabled)

            ' Each Back steps one entry down the history; after two, the starting folder is shown
            ' again and Back turns off.
            Click(b.btnBack)
            Assert.Equal(PathOf(t.PathOf("alpha")), b.SelectedFolder.ShItem.Path)
            Assert.True(b.btnFoward.Enabled)
            Click(b.btnBack)
            Assert.Equal(PathOf(t.Root), b.SelectedFolder.ShItem.Path)
            ' Folders come before files, and the dot file is listed by the Browser too.
            Assert.Equal(New String() {"alpha", "beta", ".hidden", "a.txt", "b.bin", "d.txt"}, Names(b))
            Assert.False(b.btnBack.Enabled)
            Click(b.btnFoward)
            Assert.Equal(PathOf(t.PathOf("alpha")), b.SelectedFolder.ShItem.Path)
            Assert.True(b.btnBack.Enabled And b.btnFoward.Enabled)

            ' Up is a choice of its own: it drops what Foward had left.
            Click(b.btnUpOne)
            ' Up lands on the root, and Forward turns off even though alpha's Forward entry
            ' existed.
            Assert.Equal(PathOf(t.Root), b.SelectedFolder.ShItem.Path)
            ' Up is off as well, since the test root is the folder BuildCombo was given.
            Assert.False(b.btnFoward.Enabled Or b.btnUpOne.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub NewFolderButtonNumbersTheNameAndLabelEditsRename()
        Using t As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, t.Root)
            Dim edited As New List(Of String)
            ' Records the text of each item whose label edit starts, which shows that each New
            ' Folder click opens an edit on the folder it just made.
            AddHandler b.expLV.BeforeLabelEdit, Sub(s, e) edited.Add(b.ListViewItems(e.Item).Text)
            Click(b.btnNew)
            ' The second click can't reuse the name, so it appends "(1)" with no space before it.
            Click(b.btnNew)
            Assert.True(Directory.Exists(t.PathOf("New Folder")))
            Assert.True(Directory.Exists(t.PathOf("New Folder(1)")))
            Assert.Equal(New String() {"New Folder", "New Folder(1)"}, edited.ToArray())

            ' A folder's label edit renames the directory on disk.
            Edit(b, "New Folder(1)", "gamma")
            Assert.True(Directory.Exists(t.PathOf("gamma")))
            Assert.False(Directory.Exists(t.PathOf("New Folder(1)")))
            ' The same works for a file.
            Edit(b, "a.txt", "z.txt")
            Assert.True(File.Exists(t.PathOf("z.txt")))
            Assert.False(File.Exists(t.PathOf("a.txt")))
            ' The renamed file's item stands for z.txt: it sorts by Size and by its new name,
            ' and a column shown from the header menu keeps the new name.
            b.SortByColumn(1, SortOrder.Ascending)
            ' The Size sort runs first, then the Name sort; z.txt ends last only if the item
            ' carries its new name into both comparisons.
            b.SortByColumn(0, SortOrder.Ascending)
            Assert.Equal("z.txt", Names(b).Last())
            ' Showing a column rebuilds the items' texts; the renamed item must still show z.txt
            ' afterwards.
            Entry(b.expLV.columnContextMenu, "Created").PerformClick()
            Assert.Equal("z.txt", Names(b).Last())
        End Using
    End Sub

    <Fact>
    Public Sub LabelEditsAreRefusedWhereRenamingIsNot()
        Using t As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, t.Root)
            Dim a As Integer = Array.IndexOf(Names(b), "a.txt")
            ' A Nothing label means no new text was given; the Browser cancels the edit, and the
            ' file keeps its name.
            Dim e As New LabelEditEventArgs(a, Nothing)
            Ui.Raise(b.expLV, "OnAfterLabelEdit", e)
            Assert.True(e.CancelEdit)
            Assert.True(File.Exists(t.PathOf("a.txt")))

            e = New LabelEditEventArgs(a)
            ' Files can be renamed by default, so BeforeLabelEdit is let through.
            Ui.Raise(b.expLV, "OnBeforeLabelEdit", e)
            Assert.False(e.CancelEdit)
            ' With AllowFileRename False, the same edit is refused before it starts.
            b.AllowFileRename = False
            e = New LabelEditEventArgs(a)
            Ui.Raise(b.expLV, "OnBeforeLabelEdit", e)
            Assert.True(e.CancelEdit)

            b.AllowFileRename = True
            ' On the Desktop, the My Computer entry refuses a label edit even with AllowFileRename
            ' True.
            b.SelectFolder(ExpTree.StartDir.Desktop)
            e = New LabelEditEventArgs(Array.IndexOf(Names(b), "My Computer"))
            Ui.Raise(b.expLV, "OnBeforeLabelEdit", e)
            Assert.True(e.CancelEdit)
        End Using
    End Sub

    <Fact>
    Public Sub ViewMenuSwitchesAndChecksTheView()
        Using t As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, t.Root)
            Dim items As MenuItem() = {b.mnuIcons, b.mnuList, b.mnuDetails}
            Dim views As View() = {View.LargeIcon, View.List, View.Details}
            For i As Integer = 0 To 2
                items(i).PerformClick()
                ' The check marks are set when the menu pops up, so Popup is raised before reading
                ' Checked; only the entry just clicked may end up checked.
                Ui.Raise(b.viewMenu, "OnPopup", EventArgs.Empty)
                Assert.Equal(views(i), b.ViewStyle)
                For j As Integer = 0 To 2
                    Assert.Equal(i = j, items(j).Checked)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub LanguageSwitchesTooltipsAndMenuTexts()
        ' Switching Language can change the thread's UI culture, and tests share that thread, so
        ' the Finally puts the culture back.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            ' No form is needed: tooltips and menu texts change without the control being shown.
            Using b As New Browser
                b.Language = Language.Deutsch
                Assert.Equal("Zurück", b.tTip.GetToolTip(b.btnBack))
                Assert.Equal("&Liste", b.mnuList.Text)
                b.Language = Language.English
                Assert.Equal("Back", b.tTip.GetToolTip(b.btnBack))
                Assert.Equal("&List", b.mnuList.Text)
            End Using
        Finally
            Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' beta, Icons, columns Name, Size, Created 150/60/70 wide, sorted by Size descending in groups.
    ''' </summary>
    Private Shared Sub SetState(ByVal b As Browser, ByVal t As TestFolder)
        ' SetState changes every part of the state that SaveState stores: folder, view, columns
        ' and their widths, sort, and grouping.
        Assert.True(b.SelectFolder(New CShItem(t.PathOf("beta"))))
        b.ViewStyle = View.LargeIcon
        b.StartUpColumns = New ExpListColumnType() {ExpListColumnType.Name, ExpListColumnType.Size, ExpListColumnType.Created}
        b.ListViewColumns(0).Width = 150
        b.ListViewColumns(1).Width = 60
        b.ListViewColumns(2).Width = 70
        ' Sorting and grouping both use column 1 (Size), so Grouped can be checked after loading.
        b.SortByColumn(1, SortOrder.Descending)
        b.GroupByColumn(1)
    End Sub

    Private Shared Sub ChangeState(ByVal b As Browser, ByVal t As TestFolder)
        ' Every part SetState set is changed here, so AssertState can only pass if LoadState
        ' really restored them.
        b.SelectFolder(New CShItem(t.Root))
        b.ViewStyle = View.Details
        b.StartUpColumns = New ExpListColumnType() {ExpListColumnType.Name, ExpListColumnType.Type}
        b.SortByColumn(0, SortOrder.Ascending)
        b.ClearGroups()
    End Sub

    Private Shared Sub AssertState(ByVal b As Browser, ByVal t As TestFolder)
        Assert.Equal(PathOf(t.PathOf("beta")), b.SelectedFolder.ShItem.Path)
        Assert.Equal(View.LargeIcon, b.ViewStyle)
        ' Column count and the third column's type show that the saved StartUpColumns replaced the
        ' Name/Type pair set by ChangeState.
        Assert.Equal(3, b.ListViewColumns.Count)
        Assert.Equal(ExpListColumnType.Created, b.ListViewColumns(2).ColumnType)
        Assert.Equal(150, b.ListViewColumns(0).Width)
        Assert.Equal(70, b.ListViewColumns(2).Width)
        Assert.Equal(1, b.SortColumn)
        Assert.Equal(SortOrder.Descending, b.SortOrder)
        Assert.True(b.Grouped)
    End Sub

    ''' <summary>
    ''' A sort sets its header arrows from a thread of its own, after LoadState's 100 ms; by then
    ''' the list is disposed, and gets none.
    ''' </summary>
    Private Shared Sub LetSortIconsDraw()
        ' The Sleep lets the sort's background thread finish before the next test runs; tests run
        ' one at a time.
        Thread.Sleep(500)
    End Sub

    Private Shared Sub DeleteKey(ByVal name As String)
        ' The False argument stops a throw when the test's key is already gone.
        Registry.CurrentUser.DeleteSubKeyTree(KeyRoot & "\" & name, False)
        Using root As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyRoot)
            ' The shared root key is left while any other test key remains beneath it; a missing
            ' root needs no deleting.
            If IsNothing(root) OrElse root.SubKeyCount > 0 Then Return
        End Using
        Registry.CurrentUser.DeleteSubKey(KeyRoot, False)
    End Sub

    <Fact>
    Public Sub SaveStateThenLoadStateRestoresThroughXml()
        Using t As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, t.Root)
            SetState(b, t)
            b.SaveState(t.PathOf("state.xml"))
            ChangeState(b, t)
            ' LoadState returns the saved control size, which is the Browser's current Size
            ' because SaveState ran at that size.
            Assert.Equal(b.Size, b.LoadState(t.PathOf("state.xml")))
            AssertState(b, t)
            ' The .txt path is refused with an ApplicationException, while the .xml one above was
            ' accepted.
            Assert.Throws(Of ApplicationException)(Sub() b.SaveState(t.PathOf("state.txt")))
        End Using
        LetSortIconsDraw()
    End Sub

    <Fact>
    Public Sub SaveStateThenLoadStateRestoresThroughTheRegistry()
        ' A GUID in "N" form (32 hex digits, no hyphens) gives each run its own key, so leftovers
        ' from other runs can't be read back.
        Dim name As String = "Browser" & Guid.NewGuid().ToString("N")
        Using t As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, t.Root)
            Try
                SetState(b, t)
                ' SaveState and LoadState use the same open, writable key; it is disposed before
                ' the checks.
                Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyRoot & "\" & name)
                    b.SaveState(key)
                    ChangeState(b, t)
                    Assert.Equal(b.Size, b.LoadState(key))
                End Using
                AssertState(b, t)
            Finally
                ' The Finally removes the key even when an assert fails.
                DeleteKey(name)
            End Try
        End Using
        LetSortIconsDraw()
    End Sub

    <Fact>
    Public Sub LoadStateFallsBackToTheStartUpFolderWhenTheStateCannotBeUsed()
        Dim name As String = "Browser" & Guid.NewGuid().ToString("N")
        Using t As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, t.Root)
            Dim home As String = PathOf(Environment.GetFolderPath(Environment.SpecialFolder.Personal))
            Try
                ' A missing file gives Size.Empty and leaves the shown folder unchanged.
                Assert.Equal(Size.Empty, b.LoadState(t.PathOf("none.xml")))
                Assert.Equal(PathOf(t.Root), b.SelectedFolder.ShItem.Path)
                File.WriteAllText(t.PathOf("broken.xml"), "<BrowserState>")
                ' Broken XML gives a 100x100 size and selects the Personal folder instead.
                Assert.Equal(New Size(100, 100), b.LoadState(t.PathOf("broken.xml")))
                Assert.Equal(home, b.SelectedFolder.ShItem.Path)

                ' A saved folder that is gone: its parent must not come into the combo twice.
                Directory.CreateDirectory(t.PathOf("beta/gone"))
                b.SelectFolder(New CShItem(t.PathOf("beta/gone")))
                b.SaveState(t.PathOf("state.xml"))
                Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyRoot & "\" & name)
                    b.SaveState(key)
                    Directory.Delete(t.PathOf("beta/gone"))
                    ' The saved folder no longer exists, so loading from the registry falls back
                    ' to the Personal folder as well.
                    b.LoadState(key)
                    Assert.Equal(home, b.SelectedFolder.ShItem.Path)
                End Using
                b.LoadState(t.PathOf("state.xml"))
                Assert.Equal(home, b.SelectedFolder.ShItem.Path)
                Dim paths As New List(Of String)
                For Each item As ExpComboItem In b.expCB.Items
                    ' Each combo entry's path must be new, so the fallback did not add beta a
                    ' second time.
                    Assert.DoesNotContain(item.ShItem.Path, paths)
                    paths.Add(item.ShItem.Path)
                Next

                ' A key with nothing saved keeps the columns' own widths.
                Using empty As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyRoot & "\" & name & "\empty")
                    b.LoadState(empty)
                End Using
                ' 130 is the Name column's own width, so nothing was read from the empty key.
                Assert.Equal(130, b.ListViewColumns(0).Width)
            Finally
                DeleteKey(name)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RootStartUpSelectFolderAndBuildComboSelectWhatTheySay()
        Using t As New TestFolder, f As New Form
            Dim home As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Dim b As Browser = Ui.ShowBrowser(f, home)
            ' The top folder of the test folder's path goes into the combo above home, the one selected.
            Dim parts As String() = t.Root.Split("/"c)
            Assert.True(b.SelectFolder(New CShItem("/" & parts(1))))
            Assert.Contains(parts(2), Names(b))

            b.RootDirectory = ExpTree.StartDir.MyComputer
            ' My Computer as root is selected at once, and its only listed entry is the file
            ' system root "/".
            Assert.Equal("::MyComputer", b.SelectedFolder.ShItem.Path)
            Assert.Equal(New String() {"/"}, Names(b))
            b.RootDirectory = ExpTree.StartDir.Desktop
            b.StartUpDirectory = ExpTree.StartDir.MyComputer
            Assert.Equal("::MyComputer", b.SelectedFolder.ShItem.Path)
            ' A start-up choice begins a fresh history, so Back stays off.
            Assert.False(b.btnBack.Enabled)

            Assert.True(b.SelectFolder(ExpTree.StartDir.Personal))
            Assert.Equal(PathOf(home), b.SelectedFolder.ShItem.Path)
            Assert.True(b.SelectFolder(ExpTree.StartDir.Desktop))
            Assert.Equal("::Desktop", b.SelectedFolder.ShItem.Path)
            ' The Desktop offers neither New Folder nor Up.
            Assert.False(b.btnNew.Enabled Or b.btnUpOne.Enabled)
            Assert.True(b.SelectFolder(New CShItem(t.PathOf("alpha"))))
            Dim alpha As ExpComboItem = b.SelectedFolder
            Assert.Equal(PathOf(t.PathOf("alpha")), alpha.ShItem.Path)
            Assert.True(b.SelectFolder(t.Root))
            Assert.Equal(PathOf(t.Root), b.SelectedFolder.ShItem.Path)
            ' Unlike the CShItem form, the string form returns False for beta here and keeps the
            ' current selection.
            Assert.False(b.SelectFolder(t.PathOf("beta")))
            Assert.Equal(PathOf(t.Root), b.SelectedFolder.ShItem.Path)
            ' Combo index 1 is My Computer, just under the Desktop at 0.
            b.SelectFolder(1)
            Assert.Equal("::MyComputer", b.SelectedFolder.ShItem.Path)
            b.SelectFolder(alpha)
            ' Passing a kept combo item selects that very object.
            Assert.Same(alpha, b.SelectedFolder)

            b.BuildCombo(New CShItem(t.PathOf("beta")))
            ' BuildCombo on beta leaves a single combo entry, shows beta's items, and clears the
            ' history.
            Assert.Equal(1, b.expCB.Items.Count)
            Assert.Equal(New String() {"c.txt"}, Names(b))
            Assert.False(b.btnBack.Enabled)
        End Using
    End Sub
End Class
