Imports System.Globalization
Imports System.Threading

' ExpList's jobs, tried through its public API on the TestFolder tree.
Public Class ExpListTests

    ' A shown, sortable list with the Browser's columns: Name, Size, Type, Modified.
    Private Shared Function ShowList(ByVal f As Form) As ExpList
        Dim list As New ExpList
        ' Column indexes used by the tests follow this order: 0 Name, 1 Size, 2 Type, 3 Modified.
        list.StartUpColumns = New ExpListColumnType() {ExpListColumnType.Name, ExpListColumnType.Size, ExpListColumnType.Type, ExpListColumnType.Modified}
        list.Sortable = True
        list.View = View.Details
        f.Controls.Add(list)
        f.Show()
        Return list
    End Function

    ' The list with the test folder's items added, the hidden file left out.
    Private Shared Function ShowFolder(ByVal f As Form, ByVal tf As TestFolder) As ExpList
        Dim list As ExpList = ShowList(f)
        ' GetItems yields folders and files; the list leaves the hidden one out, giving five
        ' items.
        list.AddItems(New CShItem(tf.Root).GetItems())
        Return list
    End Function

    Private Shared Sub Popup(ByVal list As ExpList)
        ' A right mouse-down comes before the Popup, as with a real right click; the menu entries
        ' are enabled while it pops up.
        Ui.Raise(list, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Ui.Raise(list.ContextMenu, "OnPopup", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub AddItemAddItemsAndDropShowItemsAndRaiseItemsAdded()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowList(f)
            Dim added As Integer
            AddHandler list.ItemsAdded, Sub(s, e) added += e.Items.Count
            list.AddItem(tf.PathOf("d.txt"))
            ' Items keep the order they were added in, with no sort; the ArrayList carries a
            ' folder, the hidden file and a file.
            list.AddItems(New ArrayList({New CShItem(tf.PathOf("alpha")), New CShItem(tf.PathOf(".hidden")), New CShItem(tf.PathOf("b.bin"))}))
            Dim drop As New DataObject(DataFormats.FileDrop, New String() {tf.PathOf("a.txt")})
            Ui.Raise(list, "OnDragDrop", New DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
            ' The hidden file is neither listed nor reported.
            Assert.Equal("d.txt,alpha,b.bin,a.txt", Names(list))
            ' ItemsAdded reports 1 + 2 + 1 = 4 items, so the hidden file is never counted.
            Assert.Equal(4, added)
        End Using
    End Sub

    <Fact>
    Public Sub ExtensionsKeepFoldersAndMatchingFilesOnly()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowList(f)
            ' Two filters of one extension list a file once.
            list.Extensions = New String() {"*.txt", "TXT"}
            list.AddItems(New CShItem(tf.Root).GetItems())
            ' b.bin matches neither filter and is dropped, while folders pass whatever the filters
            ' are.
            list.AddItem(tf.PathOf("b.bin"))
            list.AddItem(tf.PathOf("beta\c.txt"))
            Assert.Equal("alpha,beta,a.txt,d.txt,c.txt", Names(list))
        End Using
    End Sub

    <Fact>
    Public Sub FilesOnlyWithSubFoldersListsTheFilesOfEachFolder()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowList(f)
            list.FilesOnly = True
            list.SubFolders = True
            ' Each folder given adds its files, those of its subfolders first.
            list.AddItems(New ArrayList({New CShItem(tf.PathOf("alpha")), New CShItem(tf.Root)}))
            ' Alpha holds no files; for the root, beta's c.txt comes first, then the root's own
            ' three files, with the hidden file left out.
            Assert.Equal("c.txt,a.txt,b.bin,d.txt", Names(list))
        End Using
    End Sub

    <Fact>
    Public Sub HiddenFileShowsCutOnlyWithShowHiddenFiles()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowList(f)
            list.AddItem(tf.PathOf(".hidden"))
            ' By default the hidden file isn't added at all.
            Assert.Equal(0, list.Items.Count)
            list.ShowHiddenFiles = True
            list.AddItems(New CShItem(tf.Root).GetFiles())
            Assert.Equal(".hidden,a.txt,b.bin,d.txt", Names(list))
            ' Once shown, the hidden file is marked Cut while ordinary files stay Normal.
            Assert.Equal(ExpListItemState.Cut, list.Items(0).State)
            Assert.Equal(ExpListItemState.Normal, list.Items(1).State)
        End Using
    End Sub

    <Fact>
    Public Sub ColumnsShowTheirTextForEachItem()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowFolder(f, tf)
            ' Setting StartUpColumns on a filled list rebuilds each item's texts in the new column
            ' order.
            list.StartUpColumns = New ExpListColumnType() {ExpListColumnType.Name, ExpListColumnType.Type, ExpListColumnType.Size, ExpListColumnType.Modified}
            Dim texts As New List(Of String)
            For Each item As ExpListItem In list.Items
                For Each s As ListViewItem.ListViewSubItem In item.SubItems
                    texts.Add(s.Text)
                Next
            Next
            Dim d As String = File.GetLastWriteTime(tf.PathOf("d.txt")).ToString("g")
            Assert.Equal("Name,Type,Size,Modified", String.Join(",", list.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text)))
            ' With four columns, the 16 texts of alpha, beta, a.txt and b.bin come before d.txt's,
            ' so Skip(16) starts at d.txt; dates use the "g" format.
            Assert.Equal("d.txt|TXT File|196 KB|" & d, String.Join("|", texts.Skip(16).Take(4)))
            ' A folder's Size text is empty.
            Assert.Equal("alpha|File Folder|", String.Join("|", texts.Take(3)))
        End Using
    End Sub

    <Fact>
    Public Sub HeaderClickSortsThenReversesFoldersFirst()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowFolder(f, tf)
            ' -1 sorts by no column, and the list is left as it was found.
            list.SortByColumn(-1, SortOrder.None)
            Assert.Equal(Cursors.Default, f.Cursor)
            Dim seen As New List(Of String)
            AddHandler list.BeforeSort, Sub(s, e) seen.Add("before " & e.Column.Text & " " & e.SortOrder.ToString())
            AddHandler list.AfterSort, Sub(s, e) seen.Add("after " & e.Column.Text & " " & e.SortOrder.ToString())
            ' By date, folders above files in both orders; BeforeSort carries the order asked for.
            Ui.Raise(list, "OnColumnClick", New ColumnClickEventArgs(3))
            Assert.Equal("alpha,beta,b.bin,d.txt,a.txt", Names(list))
            Ui.Raise(list, "OnColumnClick", New ColumnClickEventArgs(3))
            Assert.Equal("beta,alpha,a.txt,d.txt,b.bin", Names(list))
            Assert.Equal(3, list.SortColumn)
            Assert.Equal(SortOrder.Descending, list.SortOrder)
            ' Each click raises BeforeSort then AfterSort, both carrying the new order.
            Assert.Equal("before Modified Ascending,after Modified Ascending,before Modified Descending,after Modified Descending", String.Join(",", seen))

            ' The header arrows are set on the list's own thread.
            Control.CheckForIllegalCrossThreadCalls = True
            Try
                list.SortByColumn(0, SortOrder.Ascending)
                For i As Integer = 1 To 20
                    Thread.Sleep(10)
                    Application.DoEvents()
                Next
            Finally
                Control.CheckForIllegalCrossThreadCalls = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DecodeURLDecodesEachEscapeOnce()
        ' %25 becomes % and is not decoded again, so "%2541" gives "%41", not "A"; %20 gives a
        ' space.
        Assert.Equal("a%41 b%", ExpList.DecodeURL("a%2541%20b%25"))
    End Sub

    <Fact>
    Public Sub GroupByColumnOrdersByGroupAndClearGroupsUndoesIt()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowFolder(f, tf)
            ' Grouping follows the sort column: by type, without folders first.
            Ui.Raise(list, "OnColumnClick", New ColumnClickEventArgs(2))
            Assert.Equal("alpha,beta,b.bin,a.txt,d.txt", Names(list))
            list.GroupByColumn(2)
            ' Grouping by Type puts the BIN File group before File Folder and TXT File, and the
            ' folders lose their first place.
            Assert.Equal("b.bin,alpha,beta,a.txt,d.txt", Names(list))
            Assert.True(list.Grouped)
            ' An added item keeps the grouping.
            list.AddItem(tf.PathOf("beta/c.txt"))
            ' An added item lands in its group, in sorted place.
            Assert.Equal("b.bin,alpha,beta,a.txt,c.txt,d.txt", Names(list))
            list.ClearGroups()
            Assert.False(list.Grouped)
            ' Without groups the order goes back to the folders-first Type sort.
            Assert.Equal("alpha,beta,b.bin,a.txt,c.txt,d.txt", Names(list))
        End Using
    End Sub

    <Fact>
    Public Sub ColumnMenuHidesAColumnAndShowsItAgain()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowFolder(f, tf)
            Dim size As MenuItem = Entry(list.columnContextMenu, "Size")
            ' Hiding Size removes its column and shifts the texts left, so a.txt's Type text moves
            ' to subitem 1.
            size.PerformClick()
            Assert.Equal("Name,Type,Modified", String.Join(",", list.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text)))
            Assert.Equal("TXT File", list.Items(2).SubItems(1).Text)
            ' A column shown again is appended at the end, after Modified.
            size.PerformClick()
            Assert.Equal("Name,Type,Modified,Size", String.Join(",", list.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text)))
            Assert.Equal("1 KB", list.Items(2).SubItems(3).Text)
            Assert.True(size.Checked)

            ' Cleared columns can be shown again through the menu, which holds one entry a type.
            list.Columns.Clear()
            ' Even after the columns are cleared, the menu shows Size again as the only column.
            size.PerformClick()
            Assert.Equal("Size", list.Columns(0).Text)
            list.StartUpColumns = New ExpListColumnType() {ExpListColumnType.Name}
            ' StartUpColumns rebuilds the menu with one entry a column type, seven in all,
            ' whatever columns are shown.
            Assert.Equal(7, list.columnContextMenu.MenuItems.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DefaultMenuEnablesItsEntriesAsThePopupSays()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowFolder(f, tf)
            Dim menu As ContextMenu = list.DefaultContextMenu
            ' The list shows its default menu when no other menu is set.
            Assert.Same(menu, list.ContextMenu)
            Popup(list)
            ' With nothing selected, Open and Remove are off while Remove All stays on.
            Assert.False(Entry(menu, "Open").Enabled)
            Assert.False(Entry(menu, "Remove").Enabled)
            Assert.True(Entry(menu, "Remove All").Enabled)
            Entry(menu, "Select All").PerformClick()
            Assert.Equal(5, list.SelectedItems.Count)
            Popup(list)
            ' With all five items selected, Open stays off but Remove turns on.
            Assert.False(Entry(menu, "Open").Enabled)
            Assert.True(Entry(menu, "Remove").Enabled)
            SelectOnly(list, "a.txt", "b.bin")
            Popup(list)
            ' Two selected files enable Open.
            Assert.True(Entry(menu, "Open").Enabled)
            Entry(menu, "Remove All").PerformClick()
            Popup(list)
            ' An empty list offers neither Select All nor Sort By.
            Assert.False(Entry(menu, "Select All").Enabled)
            Assert.False(Entry(menu, "Sort By").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DefaultMenuEntriesWork()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowFolder(f, tf)
            Dim menu As ContextMenu = list.DefaultContextMenu
            SelectOnly(list, "a.txt", "b.bin")
            Entry(menu, "Remove").PerformClick()
            ' Remove takes only the selected items out of the list.
            Assert.Equal("alpha,beta,d.txt", Names(list))
            Entry(Entry(menu, "View"), "List").PerformClick()
            Assert.Equal(View.List, list.View)
            Popup(list)
            Assert.True(Entry(Entry(menu, "View"), "List").Checked)
            Entry(Entry(menu, "Sort By"), "Name").PerformClick()
            Entry(Entry(menu, "Sort By"), "Name").PerformClick()
            ' The second Name click reverses the order, but the folders stay above the file.
            Assert.Equal("beta,alpha,d.txt", Names(list))
            SelectOnly(list, "beta")
            Entry(menu, "Open").PerformClick()
            ' Open on a selected folder replaces the list with that folder's items.
            Assert.Equal("c.txt", Names(list))
        End Using
    End Sub

    <Fact>
    Public Sub BoundListOffersNoRemoveAndRefusesDrops()
        Using tf As New TestFolder, f As New Form
            ' The list inside a Browser is bound to the shown folder.
            Dim list As ExpList = Ui.ShowBrowser(f, tf.PathOf("beta")).expLV
            SelectOnly(list, "c.txt")
            Popup(list)
            Assert.True(Entry(list.ContextMenu, "Open").Enabled)
            ' A bound list offers no Remove entries.
            Assert.False(Entry(list.ContextMenu, "Remove").Enabled)
            Assert.False(Entry(list.ContextMenu, "Remove All").Enabled)
            Dim drop As New DataObject(DataFormats.FileDrop, New String() {tf.PathOf("a.txt")})
            Ui.Raise(list, "OnDragDrop", New DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
            ' A drop onto a bound list is ignored.
            Assert.Equal("c.txt", Names(list))
        End Using
    End Sub

    <Fact>
    Public Sub ActivatingAFolderOpensItOrRaisesFolderActivate()
        Using tf As New TestFolder, f As New Form
            Dim list As ExpList = ShowFolder(f, tf)
            Dim raised As New List(Of String)
            AddHandler list.FolderActivate, Sub(s, e) raised.Add(e.Item.Text)
            AddHandler list.FileActivate, Sub(s, e) raised.Add(e.Item.Text)
            ' Folders raise FolderActivate and files raise FileActivate while FolderOpenOnActivate
            ' is False.
            Activate(list, "alpha")
            Activate(list, "a.txt")
            Assert.Equal("alpha,a.txt", String.Join(",", raised))
            list.FolderOpenOnActivate = True
            Activate(list, "beta")
            ' With FolderOpenOnActivate True, beta opens in place instead of raising the event.
            Assert.Equal("c.txt", Names(list))
        End Using
    End Sub

    <Fact>
    Public Sub BrowserListOpensFolderInComboAndRefreshesOnF5()
        Using tf As New TestFolder, f As New Form
            Dim b As Browser = Ui.ShowBrowser(f, tf.Root)
            File.WriteAllText(tf.PathOf("e.txt"), "e")
            ' F5, handled on key up, reloads the folder, so the file written after start-up
            ' appears.
            Ui.Raise(b.expLV, "OnKeyUp", New KeyEventArgs(Keys.F5))
            Assert.Contains("e.txt", Names(b.expLV))
            Activate(b.expLV, "beta")
            ' Activating a folder in the Browser's list moves the combo to it.
            Assert.Equal(New CShItem(tf.PathOf("beta")).Path, b.SelectedFolder.ShItem.Path)
            Assert.Equal("c.txt", Names(b.expLV))
        End Using
    End Sub

    <Fact>
    Public Sub LanguageRebuildsTheShownMenu()
        ' Changing Language can change the thread's UI culture, so it is put back in the Finally.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            Using tf As New TestFolder, f As New Form
                Dim list As ExpList = ShowFolder(f, tf)
                list.Language = Language.Deutsch
                ' After the switch, the rebuilt default menu is still the one the list shows.
                Assert.Same(list.DefaultContextMenu, list.ContextMenu)
                Entry(Entry(list.ContextMenu, "Sortieren nach"), "Name").PerformClick()
                Assert.Equal(0, list.SortColumn)
                Entry(list.ContextMenu, "Alles auswählen").PerformClick()
                Assert.Equal(5, list.SelectedItems.Count)
                Entry(list.columnContextMenu, "Größe").PerformClick()
                ' The German column menu entry still hides Size, leaving three columns.
                Assert.Equal(3, list.Columns.Count)
                list.Language = Language.English
                Assert.Same(list.DefaultContextMenu, list.ContextMenu)
                Assert.Equal("Open", list.ContextMenu.MenuItems(0).Text)
                ' Switching back rebuilds the menus in English, where Sort By's second entry is
                ' Type.
                Assert.Equal("Type", Entry(list.ContextMenu, "Sort By").MenuItems(1).Text)
            End Using
        Finally
            Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

End Class
