' Combines a folder combo box (expCB) and a file list (expLV) into one user control, with toolbar
' buttons for back, forward, up, new folder and view style. Each folder selected in the combo is
' pushed onto a back history that Back and Foward walk, and a flag tells the selection handler
' whether a change came from that navigation. Most properties and the sort and group methods pass
' straight through to the two inner controls, and the list's events are raised again from this
' control. SaveState and LoadState write and restore the folder path, view, columns, sort and size
' to an XML file or a registry key, and the two stores keep the folder path in opposite orders.
' Label edits on the list rename the matching file or folder on disk.
Option Explicit On 
Imports System.IO
Imports System.Threading
Imports System.Resources
Imports System.ComponentModel

''' <summary>
''' Makes SelectedFolderChanged the default event and SelectedItems the default property that the
''' Windows Forms designer offers for this control.
''' </summary>
<DefaultEvent("SelectedFolderChanged"), DefaultProperty("SelectedItems")> _
Public Class Browser
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised again from the list's SelectedIndexChanged, passing along the list's own sender
    ''' rather than this control.
    ''' </summary>
    Public Event SelectedListIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Unlike the other relayed events, this one is raised with this control as the sender.
    ''' </summary>
    Public Event SelectedFolderChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Relayed unchanged from the list when a file is activated, as are FolderActivate, BeforeSort
    ''' and AfterSort below.
    ''' </summary>
    Public Event FileActivate(ByVal sender As Object, ByVal e As ExpListItemEventArgs)
    Public Event FolderActivate(ByVal sender As Object, ByVal e As ExpListItemEventArgs)
    Public Event BeforeSort(ByVal sender As Object, ByVal e As ExpListSortEventArgs)
    Public Event AfterSort(ByVal sender As Object, ByVal e As ExpListSortEventArgs)

    Private m_sortColumn As Integer = -1
    ''' <summary>
    ''' Back history whose last entry is kept as the current folder, so Back needs at least two
    ''' entries, and CheckButtons enables the Back button on that same count.
    ''' </summary>
    Private m_backList As New ArrayList
    ''' <summary>
    ''' Forward stack filled by Back; its last entry is the next folder Foward selects, and a
    ''' selection change not made by Back or Foward clears it.
    ''' </summary>
    Private m_fowardList As New ArrayList
    ''' <summary>
    ''' Set just before Back or Foward changes the combo selection, so the selection handler keeps
    ''' the forward list; the handler resets it to False after use.
    ''' </summary>
    Private m_navigate As Boolean = False

    ''' <summary>
    ''' String lookups through this manager follow the current thread's UI culture, which the
    ''' Language property changes.
    ''' </summary>
    Dim rm As ResourceManager = New ResourceManager("ExplorerControls.ControlStrings", GetType(Browser).Assembly)
    ''' <summary>
    ''' Starts at OperatingSystem, so setting Language to OperatingSystem before any other value
    ''' exits early and leaves the thread culture untouched.
    ''' </summary>
    Private m_language As ExplorerControls.Language = ExplorerControls.Language.OperatingSystem
    ''' <summary>
    ''' Gates both renaming by label edit and the automatic naming of new folders; when False,
    ''' btnNew asks for a name instead.
    ''' </summary>
    Private m_allowFileRename As Boolean = True

#Region "PROPERTIES"


#Region "ComboBox"
    <Browsable(False)> Public ReadOnly Property SelectedFolder() As ExplorerControls.ExpComboItem
        Get
            Return expCB.SelectedFolder
        End Get
    End Property

    ''' <summary>
    ''' Changing the root resets the history to the folder the combo selects afterwards, so Back and
    ''' Foward cannot return to folders of the old tree.
    ''' </summary>
    <Description("Root Directory for the ComboBox."), Category("ComboBox")> Public Property RootDirectory() As ExpTree.StartDir
        Get
            Return expCB.RootDirectory
        End Get
        Set(ByVal Value As ExpTree.StartDir)
            If expCB.RootDirectory <> Value Then
                expCB.RootDirectory = Value
                m_backList = New ArrayList
                m_fowardList = New ArrayList
                m_backList.Add(expCB.SelectedItem)
                CheckButtons()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same history reset as RootDirectory, applied when the startup folder changes.
    ''' </summary>
    <Description("Startup Directory for the ComboBox."), Category("ComboBox")> Public Property StartUpDirectory() As ExpTree.StartDir
        Get
            Return expCB.StartUpDirectory
        End Get
        Set(ByVal Value As ExpTree.StartDir)
            If expCB.StartUpDirectory <> Value Then
                expCB.StartUpDirectory = Value
                m_backList = New ArrayList
                m_fowardList = New ArrayList
                m_backList.Add(expCB.SelectedItem)
                CheckButtons()
            End If
        End Set
    End Property

    <Category("ComboBox"), Description("Maximum number of drop-down items shown in the ComboBox.")> _
    Public Property MaxComboDropDownItems() As Integer
        Get
            Return expCB.MaxDropDownItems
        End Get
        Set(ByVal Value As Integer)
            expCB.MaxDropDownItems = Value
        End Set
    End Property

    <Description("ComboBox Item Height."), Category("ComboBox")> Public Property ComboItemHeight() As Integer
        Get
            Return expCB.ItemHeight
        End Get
        Set(ByVal Value As Integer)
            expCB.ItemHeight = Value
        End Set
    End Property

    <Description("Whether to show the full path in the ComboBox edit area."), Category("ComboBox")> Public Property DisplayPath() As Boolean
        Get
            Return expCB.DisplayPath
        End Get
        Set(ByVal Value As Boolean)
            expCB.DisplayPath = Value
        End Set
    End Property

#End Region

#Region "ListView"
    <Browsable(False)> Public ReadOnly Property ListViewItems() As ExpListItemCollection
        Get
            Return expLV.Items
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SelectedItems() As SelectedExpListItemCollection
        Get
            Return expLV.SelectedItems
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property ListViewColumns() As ExpListColumnCollection
        Get
            Return expLV.Columns
        End Get
    End Property

    <Category("ListView"), Description("ListView StartUp Columns.")> Public Property StartUpColumns() As ExpListColumnType()
        Get
            Return expLV.StartUpColumns
        End Get
        Set(ByVal value As ExpListColumnType())
            expLV.StartUpColumns = value
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property SortOrder() As System.Windows.Forms.SortOrder
        Get
            Return expLV.SortOrder
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SortColumn() As Integer
        Get
            Return expLV.SortColumn
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property Grouped() As Boolean
        Get
            Return expLV.Grouped
        End Get
    End Property

    <Category("ListView"), Description("Open files in ListView when activated.")> Public Property FileOpenOnActivate() As Boolean
        Get
            Return expLV.FileOpenOnActivate
        End Get
        Set(ByVal Value As Boolean)
            expLV.FileOpenOnActivate = Value
        End Set
    End Property

    <Category("ListView"), Description("Open folders in ListView when activated.")> Public Property FolderOpenOnActivate() As Boolean
        Get
            Return expLV.FolderOpenOnActivate
        End Get
        Set(ByVal Value As Boolean)
            expLV.FolderOpenOnActivate = Value
        End Set
    End Property

    <Category("ListView"), Description("Filter sting for file types to be shown in the ListView.")> Public Property Extensions() As String()
        Get
            Return expLV.Extensions
        End Get
        Set(ByVal Value As String())
            expLV.Extensions = Value
        End Set
    End Property

    <Category("ListView"), Description("ListView Multiselect.")> Public Property Multiselect() As Boolean
        Get
            Return expLV.MultiSelect
        End Get
        Set(ByVal Value As Boolean)
            expLV.MultiSelect = Value
        End Set
    End Property

    <Category("ListView"), Description("ListView AllowDrop.")> Public Property AllowListViewDrop() As Boolean
        Get
            Return expLV.AllowDrop
        End Get
        Set(ByVal Value As Boolean)
            expLV.AllowDrop = Value
        End Set
    End Property

    <Category("ListView"), Description("ListView ContextMenu.")> Public Property ListViewContextMenu() As ContextMenu
        Get
            Return expLV.ContextMenu
        End Get
        Set(ByVal Value As ContextMenu)
            expLV.ContextMenu = Value
        End Set
    End Property

    <Category("ListView"), Description("Default ListView ContextMenu.")> Public ReadOnly Property DefaultContextMenu() As ContextMenu
        Get
            Return expLV.DefaultContextMenu
        End Get
    End Property

    <Category("ListView"), Description("Sets whether ListView Columns can be reordered by the user.")> Public Property AllowColumnReorder() As Boolean
        Get
            Return expLV.AllowColumnReorder
        End Get
        Set(ByVal Value As Boolean)
            expLV.AllowColumnReorder = Value
        End Set
    End Property

    <Category("ListView"), Description("Allow the user to change the available columns by activating the ColumnHeaderContextMenu.")> Public Property AllowColumnChanges() As Boolean
        Get
            Return expLV.AllowColumnChanges
        End Get
        Set(ByVal Value As Boolean)
            expLV.AllowColumnChanges = Value
        End Set
    End Property

    <Category("ListView"), Description("Sets ListView Background Image.")> Public Property ListViewBackgroundImage() As String
        Get
            Return expLV.BackgroundImage
        End Get
        Set(ByVal Value As String)
            expLV.BackgroundImage = Value
        End Set
    End Property

    <Category("ListView"), Description("Sets ListView Background Image Position.")> Public Property ListViewBackgroundImagePosition() As ContentAlignment
        Get
            Return expLV.BackgroundImagePosition
        End Get
        Set(ByVal Value As ContentAlignment)
            expLV.BackgroundImagePosition = Value
        End Set
    End Property

    <Category("ListView"), Description("Sets ListView View Style.")> Public Property ViewStyle() As System.Windows.Forms.View
        Get
            Return expLV.View
        End Get
        Set(ByVal Value As System.Windows.Forms.View)
            ' ViewStyle never applies SmallIcon; it stores List instead, so the getter then
            ' returns List. The view menu likewise has entries only for Details, LargeIcon and
            ' List.
            If Value = View.SmallIcon Then
                expLV.View = View.List
            Else
                expLV.View = Value
            End If
        End Set
    End Property
#End Region

#Region "Options"
    <Category("Options"), Description("Add hidden files to the list.")> Public Property ShowHiddenFiles() As Boolean
        Get
            Return expLV.ShowHiddenFiles
        End Get
        Set(ByVal Value As Boolean)
            ' One switch drives both controls: hidden files in the list and hidden folders in the
            ' combo.
            expLV.ShowHiddenFiles = Value
            expCB.ShowHiddenFolders = Value
        End Set
    End Property

    <Category("Options"), Description("Choose Language.")> Public Property Language() As Language
        Get
            Return m_language
        End Get
        Set(ByVal Value As Language)
            ' Returns before touching the thread culture when the value is unchanged.
            If m_language = Value Then Exit Property

            m_language = Value
            Select Case Value
                Case ExplorerControls.Language.English
                    expLV.Language = ExplorerControls.Language.English
                    ' Changes the UI culture of the whole calling thread, not just this control,
                    ' so other resource lookups on that thread follow it too; SetLanguage then
                    ' reloads tooltips and menu texts from rm.
                    Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en")
                    SetLanguage()
                    Me.Refresh()
                Case ExplorerControls.Language.Deutsch
                    expLV.Language = ExplorerControls.Language.Deutsch
                    Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("de")
                    SetLanguage()
                    Me.Refresh()
                Case ExplorerControls.Language.OperatingSystem
                    expLV.Language = ExplorerControls.Language.OperatingSystem
                    ' For OperatingSystem the thread's formatting culture is reused as its UI
                    ' culture.
                    Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentCulture
                    SetLanguage()
                    Me.Refresh()
            End Select
        End Set
    End Property

    <Category("Options"), Description("Allows the user to edit the filenames showed in the browser.")> Public Property AllowFileRename() As Boolean
        Get
            Return m_allowFileRename
        End Get
        Set(ByVal Value As Boolean)
            m_allowFileRename = Value
        End Set
    End Property

#End Region

#End Region

#Region "Construction"
    ''' <summary>
    ''' SetLanguage runs after InitializeComponent because it writes into the tooltip and menu items
    ''' that InitializeComponent creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        SetLanguage()

    End Sub

#End Region

#Region "Options Code"
    ''' <summary>
    ''' Reads every tooltip and view menu caption from rm for the current UI culture; called at
    ''' construction and whenever Language changes.
    ''' </summary>
    Private Sub SetLanguage()
        tTip.SetToolTip(btnBack, rm.GetString("Back"))
        tTip.SetToolTip(btnFoward, rm.GetString("Foward"))
        tTip.SetToolTip(btnUpOne, rm.GetString("UpOne"))
        tTip.SetToolTip(btnNew, rm.GetString("New"))
        tTip.SetToolTip(btnView, rm.GetString("View"))
        mnuDetails.Text = rm.GetString("Details")
        mnuList.Text = rm.GetString("List")
        mnuIcons.Text = rm.GetString("Icons")
    End Sub

    ''' <summary>
    ''' Each view menu item sets the list's view directly; viewMenu_Popup later reads the view back
    ''' to place the check mark.
    ''' </summary>
    Private Sub mnuIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIcons.Click
        expLV.View = View.LargeIcon
    End Sub

    Private Sub mnuList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList.Click
        expLV.View = View.List
    End Sub

    Private Sub mnuDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDetails.Click
        expLV.View = View.Details
    End Sub

#End Region

#Region "Button Click Code"
    ''' <summary>
    ''' Creates a folder inside the selected combo folder. With renaming allowed and a Name first
    ''' column, it picks a free default name and starts a label edit on it; otherwise it asks for
    ''' the name first and creates the folder as typed.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        'Do not add a new folder if parent folder is special files or links
        If expCB.SelectedIndex < 0 Then Exit Sub

        Dim folderName As String = rm.GetString("NewFolder")

        ' Automatic naming relies on an in-place edit afterwards, which BeforeLabelEdit only
        ' permits with a Name first column and renaming allowed; otherwise the name comes from an
        ' InputBox placed relative to the parent form, and a blank answer, including Cancel, ends
        ' here.
        If expLV.Columns(0).ColumnType <> ExpListColumnType.Name Or Not m_allowFileRename Then
            folderName = InputBox("Enter Folder Name:", "Create New Folder", , Me.ParentForm.Left + 25, Me.ParentForm.Top + 50)
            If folderName.Trim = "" Then Exit Sub
        End If

        Dim startText As String = expCB.SelectedFolder.ShItem.Path

        Dim add As String = ""

        Dim nFolder As String

        ' A three-character path such as a drive root already ends in a separator, so the name is
        ' appended directly: "C:\" plus "Docs" gives "C:\Docs", while "C:\Data" plus "Docs" gives
        ' "C:\Data\Docs".
        If startText.Length = 3 Then
            nFolder = startText + folderName
        Else
            nFolder = startText + "\" + folderName
        End If

        Try
            If expLV.Columns(0).ColumnType = ExpListColumnType.Name And m_allowFileRename Then
                ' Probes suffixes until a free name is found: if "X" and "X(1)" both exist, add
                ' becomes "(1)", then "(2)", "X(2)" is free and gets appended. If all 10000
                ' suffixes are taken, add stays "(10000)" without a check and the Exists test
                ' below reports the clash.
                Dim x As Integer = 1
                While x <= 10000
                    If IO.Directory.Exists(nFolder + add) = False Then
                        Exit While
                    Else
                        add = "(" & x & ")"
                    End If
                    x += 1
                End While
                nFolder &= add
            End If

            ' Creates the folder only if the final path is free; a taken path, possible with a
            ' typed name, shows the could-not-create message.
            If IO.Directory.Exists(nFolder) = False Then
                IO.Directory.CreateDirectory(nFolder)

                ' The list must be reloaded before the search below, since the new folder only
                ' appears among expLV.Items after the refresh.
                Me.RefreshBrowser() 'Refresh the contents of the ListView

                expLV.Select() 'Bring focus to the list so the new folder will be edited

                Dim x As ExpListItem

                Dim labelEdit As Boolean = expLV.LabelEdit

                ' BeginEdit needs label editing on, so it is forced on for the loop after saving
                ' the previous setting.
                expLV.LabelEdit = True

                For Each x In expLV.Items
                    ' Matches by full path, so the item found is the folder just created even when
                    ' its name carries a "(n)" suffix.
                    If x.ShItem.Path = nFolder Then 'The item that matches the 'new folder being made
                        x.Selected = True

                        x.BeginEdit() 'Enables the edit box on the selected item in the ListView

                        Exit For 'Exit the For loop if item is found
                    End If
                Next
                ' The edit begun above goes on; the list's own setting comes back.
                expLV.LabelEdit = labelEdit
            Else
                MessageBox.Show(rm.GetString("CouldNotCreateFolder") + vbCrLf + nFolder, rm.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Any exception from the directory calls or the refresh is shown with its stack trace,
            ' and no item is put into edit mode.
            MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, rm.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Renames the file or folder on disk to the edited label, then points the item at the new
    ''' path; any failure cancels the edit so the label reverts.
    ''' </summary>
    Private Sub expLV_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles expLV.AfterLabelEdit
        Dim text As String

        Try
            ' e.Label is Nothing when the edit ends without a change, and calling ToString on it
            ' throws, so the Catch cancels instead of renaming.
            text = e.Label.ToString
        Catch ex As Exception
            e.CancelEdit = True
            Exit Sub
        End Try

        Dim x As CShItem = expLV.Items(e.Item).ShItem

        Dim path As String = x.Path
        ' Splits the path at its last backslash: for "C:\Docs\report.txt" dCount is 7, oName
        ' becomes "report.txt" and newPath "C:\Docs\". A path with no backslash cannot be split,
        ' so the edit is cancelled.
        Dim dCount As Integer = path.LastIndexOf("\")

        If dCount = -1 Then 'Error check
            e.CancelEdit = True
            Exit Sub
        End If

        Dim oName As String = path.Remove(0, dCount + 1)

        Dim newPath As String = x.Path.Remove(dCount + 1, oName.Length)

        Try
            ' Folders are moved with the typed text as their new name; items that are neither
            ' folders nor file system entries are not moved.
            If x.IsFolder Then
                Directory.Move(x.Path, newPath + text)
            ElseIf x.IsFileSystem Then
                ' When the shown name equals the name on disk, the typed text is the full new
                ' name. Otherwise the shown name is replaced inside the disk name, so "report.txt"
                ' shown as "report" and edited to "summary" moves to "summary.txt", keeping the
                ' extension that was not shown.
                If oName = x.DisplayName Then
                    File.Move(x.Path, newPath + text)
                Else
                    text = oName.Replace(x.DisplayName, text)
                    File.Move(x.Path, newPath + text)
                End If
            End If
            ' The item now stands for the new path, so its name, sorting and grouping follow it.
            expLV.Items(e.Item).ShItem = New CShItem(newPath + text)

            'Make sure the ListView is reloaded when the label edit is done.
            expLV.m_ListNeedsReloading = True
        Catch ex As Exception
            ' Move failures, such as a name already in use or an invalid name, show the message
            ' and cancel, leaving the label as it was.
            MessageBox.Show(ex.Message, rm.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.CancelEdit = True
        Finally
        End Try
    End Sub

    Private Sub expLV_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles expLV.BeforeLabelEdit
        ' Same rule as btnNew: in-place renaming needs a Name first column and AllowFileRename.
        If expLV.Columns(0).ColumnType <> ExpListColumnType.Name Or Not m_allowFileRename Then
            e.CancelEdit = True
        End If

        Dim x As CShItem = expLV.Items(e.Item).ShItem

        ' Items outside the file system and disks cannot be renamed, whatever the options.
        If Not x.IsFileSystem Or x.IsDisk Then
            e.CancelEdit = True
        End If
    End Sub

    Private Sub btnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.Click
        ' Drops the view menu just below the button's left edge.
        Me.viewMenu.Show(Me.btnView, New System.Drawing.Point(0, Me.btnView.Height))
    End Sub

    Private Sub viewMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles viewMenu.Popup
        ' All three checks are cleared first, so a view with no menu entry, such as Tile, leaves
        ' none checked.
        mnuDetails.Checked = False
        mnuIcons.Checked = False
        mnuList.Checked = False

        Select Case expLV.View
            Case View.Details
                mnuDetails.Checked = True
            Case View.LargeIcon
                mnuIcons.Checked = True
            Case View.List
                mnuList.Checked = True
        End Select

    End Sub

#End Region

#Region "Control Events"
    ''' <summary>
    ''' Records each combo selection in the back history and updates the toolbar; a negative index,
    ''' meaning no selection, is ignored.
    ''' </summary>
    Private Sub expCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles expCB.SelectedIndexChanged
        If expCB.SelectedIndex < 0 Then Exit Sub

        ' Skips adding when the two newest history entries are both already the selected item, so
        ' a selection reported again does not pile up repeats.
        If m_backList.Count > 1 Then
            If m_backList(m_backList.Count - 1) Is expCB.SelectedItem And m_backList(m_backList.Count - 2) Is expCB.SelectedItem Then
                Exit Sub
            End If
        End If

        ' Appends the new folder. During Back this is the folder being returned to, which Back
        ' removes again right after setting SelectedIndex: history [A, B, C] becomes [A, B] in
        ' Back, [A, B, B] here and [A, B] once Back finishes.
        m_backList.Add(expCB.SelectedItem)

        ' A selection made by the user or by any code other than Back and Foward starts a new
        ' branch and drops the forward history.
        If m_navigate = False Then
            m_fowardList.Clear()
        End If

        CheckButtons()

        m_navigate = False

        ' Up is disabled while the first combo entry is selected and enabled for any later entry.
        If Me.expCB.Items.IndexOf(Me.expCB.SelectedItem) > 0 Then
            btnUpOne.Enabled = True
        Else
            btnUpOne.Enabled = False
        End If

        Dim x As CShItem = expCB.SelectedItem.ShItem
        ' btnNew builds the new path by appending to this folder's path, so it is disabled for
        ' links, for paths starting with "::" and for paths containing "/".
        If x.IsLink Or x.Path.StartsWith("::") Or x.Path.LastIndexOf("/"c) > -1 Then
            btnNew.Enabled = False
        Else
            btnNew.Enabled = True
        End If

    End Sub

    Private Sub expLV_SelectedFolderChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles expLV.SelectedFolderChanged
        RaiseEvent SelectedFolderChanged(Me, e)
    End Sub

    Private Sub expLV_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles expLV.SelectedIndexChanged
        RaiseEvent SelectedListIndexChanged(sender, e)
    End Sub

    Private Sub expLV_FileActivate(ByVal sender As Object, ByVal e As ExpListItemEventArgs) Handles expLV.FileActivate
        RaiseEvent FileActivate(sender, e)
    End Sub

    Private Sub expLV_FolderActivate(ByVal sender As Object, ByVal e As ExpListItemEventArgs) Handles expLV.FolderActivate
        RaiseEvent FolderActivate(sender, e)
    End Sub

    Private Sub expLV_AfterSort(ByVal sender As Object, ByVal e As ExpListSortEventArgs) Handles expLV.AfterSort
        RaiseEvent AfterSort(sender, e)
    End Sub

    Private Sub expLV_BeforeSort(ByVal sender As Object, ByVal e As ExpListSortEventArgs) Handles expLV.BeforeSort
        RaiseEvent BeforeSort(sender, e)
    End Sub

    ''' <summary>
    ''' Passes through to the list; imageDelay defaults to 0 here, while LoadState passes 100.
    ''' </summary>
    Public Sub SortByColumn(ByVal columnIndex As Integer, ByVal sortorder As System.Windows.Forms.SortOrder, Optional ByVal imageDelay As Integer = 0)
        expLV.SortByColumn(columnIndex, sortorder, imageDelay)
    End Sub

    ''' <summary>
    ''' Returns the list's own result for grouping by that column.
    ''' </summary>
    Public Function GroupByColumn(ByVal columnIndex As Integer) As Boolean
        Return expLV.GroupByColumn(columnIndex)
    End Function

    Public Sub ClearGroups()
        expLV.ClearGroups()
    End Sub

#End Region

#Region "Public Methods Code"
    ''' <summary>
    ''' Writes the state as a DataSet named BrowserState with the tables Folders, View, Columns,
    ''' Size and Sorting, the layout LoadState(String) reads back. The name must end in ".xml" in
    ''' any letter case, or an ApplicationException is thrown before anything is written.
    ''' </summary>
    Public Sub SaveState(ByVal xmlFile As String)
        Dim extension As String = xmlFile.ToLower
        If Not extension.EndsWith(".xml") Then
            Throw New ApplicationException("Setting file must be an XML file.")
        End If

        Dim dsState = New DataSet("BrowserState")


        Dim dtFolders = New DataTable("Folders")
        Dim dcPath = New DataColumn("Path", Type.GetType("System.String"))
        dtFolders.Columns.Add(dcPath)
        dsState.Tables.Add(dtFolders)


        Dim ec As ExpComboItem
        Dim foldersList = New ArrayList

        ec = Me.SelectedFolder

        ' Walks from the selected folder up through Parent until Nothing, inserting at the front,
        ' so Folders lists the root first and the selected folder last; LoadState takes the last
        ' row as the folder to select. With nothing selected the table stays empty.
        Do Until (IsNothing(ec))
            foldersList.Insert(0, ec) 'Insert in 0 so it ends up being added to the ArrayList in reverse order ("C:" becomes the first entry instead of the last)
            ec = ec.Parent
        Loop

        For Each ec In foldersList
            Dim drFolders = dtFolders.NewRow
            drFolders(0) = ec.ShItem.Path
            dtFolders.Rows.Add(drFolders)
        Next


        ' Columns created without a type are string columns in a DataSet, so numbers and flags are
        ' written as text and LoadState converts them back with CType, CInt and CBool.
        Dim dtView = New DataTable("View")
        Dim dcStyle = New DataColumn("ViewStyle")
        dsState.Tables.Add(dtView)
        dtView.Columns.Add(dcStyle)
        Dim drView = dtView.NewRow
        drView(0) = Me.expLV.View.ToString
        dtView.Rows.Add(drView)

        Dim dtColumns = New DataTable("Columns")
        Dim dcWidth = New DataColumn("Width")
        Dim dcType = New DataColumn("Type")
        dsState.Tables.Add(dtColumns)
        dtColumns.Columns.Add(dcWidth)
        dtColumns.Columns.Add(dcType)

        Dim exc As ExpListColumn
        ' One row per entry of expLV.Columns, with the type stored as its integer value so
        ' LoadState can cast it back to ExpListColumnType.
        For Each exc In Me.expLV.Columns
            Dim drColumns = dtColumns.NewRow
            drColumns(0) = exc.Width
            drColumns(1) = CInt(exc.ColumnType)
            dtColumns.Rows.Add(drColumns)
        Next

        Dim dtSize = New DataTable("Size")
        Dim dcWidth2 = New DataColumn("Width")
        Dim dcheight = New DataColumn("Height")
        dsState.Tables.Add(dtSize)
        dtSize.Columns.Add(dcWidth2)
        dtSize.Columns.Add(dcheight)
        Dim drSize = dtSize.NewRow
        drSize(0) = Me.Width
        drSize(1) = Me.Height
        dtSize.Rows.Add(drSize)

        Dim dtSorting = New DataTable("Sorting")
        Dim dcSort = New DataColumn("ColumnIndex")
        Dim dcOrder = New DataColumn("Order")
        Dim dcGroup = New DataColumn("Group")
        dsState.Tables.Add(dtSorting)
        dtSorting.Columns.Add(dcSort)
        dtSorting.Columns.Add(dcOrder)
        dtSorting.Columns.Add(dcGroup)
        Dim drSorting = dtSorting.NewRow
        ' A SortColumn of -1 is written as is; LoadState skips sorting for any value below 0.
        drSorting(0) = Me.expLV.SortColumn
        drSorting(1) = Me.expLV.SortOrder
        drSorting(2) = Me.expLV.Grouped

        dtSorting.Rows.Add(drSorting)

        ' WriteXml replaces any existing file of that name.
        dsState.WriteXml(xmlFile)
    End Sub

    ''' <summary>
    ''' Stores the same state as named values under regKey. Unlike the XML form, SelectedFolder
    ''' holds the selected folder first and the root last, which LoadState(RegistryKey) reads in
    ''' reverse. String arrays become multi-string values.
    ''' </summary>
    Public Sub SaveState(ByVal regKey As Microsoft.Win32.RegistryKey)
        Dim ec As ExpComboItem

        ec = Me.SelectedFolder

        Dim i As Integer = 0
        Dim folders() As String

        Do Until (IsNothing(ec))
            ' ReDim Preserve grows the array by one per ancestor; for a selected folder whose
            ' parent is the root, it ends as {selected path, root path}.
            ReDim Preserve folders(i)
            folders(i) = ec.ShItem.Path

            i += 1
            ec = ec.Parent
        Loop

        regKey.SetValue("SelectedFolder", folders)

        regKey.SetValue("ViewStyle", Me.expLV.View.ToString)

        i = 0
        Dim exc As ExpListColumn
        Dim columnWidths As String()
        Dim columnTypes As String()

        For Each exc In Me.expLV.Columns
            ReDim Preserve columnWidths(i)
            ReDim Preserve columnTypes(i)
            columnWidths(i) = CStr(exc.Width)
            ' Types are saved as the text of their integer values, which LoadState parses with
            ' CInt before casting back.
            columnTypes(i) = CStr(CInt(exc.ColumnType))

            i += 1
        Next

        regKey.SetValue("ColumnWidths", columnWidths)
        regKey.SetValue("ColumnTypes", columnTypes)

        regKey.SetValue("Width", Me.Width)
        regKey.SetValue("Height", Me.Height)

        regKey.SetValue("SortingColumn", Me.expLV.SortColumn)
        regKey.SetValue("SortOrder", Me.expLV.SortOrder)
        regKey.SetValue("Grouped", Me.expLV.Grouped)
    End Sub

    ''' <summary>
    ''' Restores the parts the four flags select from a file written by SaveState(String) and
    ''' returns the saved size for the caller to apply; the control is not resized here. A missing
    ''' file returns an empty Size of 0 by 0 with nothing changed, and a failure returns 100 by 100.
    ''' </summary>
    Public Function LoadState(ByVal xmlFile As String, Optional ByVal loadView As Boolean = True, Optional ByVal loadColumnWidth As Boolean = True, Optional ByVal loadSortOrder As Boolean = True, Optional ByVal loadSelectedFolder As Boolean = True) As System.Drawing.Size
        If Not File.Exists(xmlFile) Then
            Exit Function
        End If

        Dim dsState = New DataSet

        Try
            dsState.ReadXml(xmlFile)

            If loadView Then
                ' Only "LargeIcon" and "List" are matched; any other saved text, including
                ' "SmallIcon" or "Tile", falls back to Details.
                Dim savedView As Object = dsState.Tables("View").Rows(0).Item(0)

                If (savedView = "LargeIcon") Then
                    Me.expLV.View = View.LargeIcon
                ElseIf (savedView = "List") Then
                    Me.expLV.View = View.List
                Else
                    Me.expLV.View = View.Details
                End If
            End If

            Dim i As Integer

            If loadColumnWidth Then
                ' The array is sized to the row count, so an empty Columns table gives a
                ' zero-length array and StartUpColumns is left alone.
                Dim columnTypes(dsState.Tables("Columns").Rows.Count - 1) As ExpListColumnType
                Dim columnType As ExpListColumnType

                For i = 0 To dsState.Tables("Columns").Rows.Count - 1
                    columnType = CType(dsState.Tables("Columns").Rows(i).Item(1), ExpListColumnType)
                    columnTypes(i) = columnType
                Next

                If columnTypes.Length > 0 Then
                    ' The column set is replaced before widths are applied, so width i lands on
                    ' the column whose type was saved at i.
                    Me.expLV.StartUpColumns = columnTypes
                End If

                For i = 0 To dsState.Tables("Columns").Rows.Count - 1
                    Me.expLV.Columns(i).Width = CType(dsState.Tables("Columns").Rows(i).Item(0), Integer)
                Next
            End If

            If loadSelectedFolder Then
                ' Rebuilds the combo from its current first item, or from the desktop when it is
                ' empty, before searching it for the saved path.
                If Me.expCB.Items.Count = 0 Then
                    Me.expCB.BuildCombo(CShItem.GetDeskTop, True)
                Else
                    Me.expCB.BuildCombo(CType(expCB.Items(0), ExplorerControls.ExpComboItem).ShItem, True)
                End If

                Dim PrevFolder, NextFolder As ExpComboItem
                Dim LastFolder As String

                LastFolder = CStr(dsState.Tables("Folders").Rows(dsState.Tables("Folders").Rows.Count - 1).Item(0))

                ' Selecting the saved folder directly is tried first; the rebuilding below only
                ' runs when the combo cannot select it as it stands.
                If Not Me.expCB.SelectFolder(LastFolder) Then
                    Dim k As Integer = 0
                    Dim allFound As Boolean = True

                    ' Scans forward through the combo for each saved folder from the root down,
                    ' never resetting k, so the match for row i must come after the one for row
                    ' i-1. PrevFolder ends as the deepest saved folder already present; if a row
                    ' is not found, Exit For leaves i on that row.
                    For i = 0 To dsState.Tables("Folders").Rows.Count - 1
                        Do While CType(expCB.Items(k), ExplorerControls.ExpComboItem).ShItem.Path <> CType(dsState.Tables("Folders").Rows(i).Item(0), String)
                            k += 1
                            If k >= Me.expCB.Items.Count Then
                                allFound = False
                                Exit For
                            End If
                        Loop
                        PrevFolder = CType(expCB.Items(k), ExplorerControls.ExpComboItem)
                    Next

                    ' If every saved folder was found, the loop ran to the end and left i equal to
                    ' the row count, so the loop below has nothing left to add.
                    If allFound Then
                        Me.expCB.SelectedIndex = expCB.Items.IndexOf(PrevFolder)
                    End If

                    ' Resumes at the first missing row: each saved path is looked up among
                    ' PrevFolder's subfolders and added to the combo as its child, which then
                    ' becomes the parent for the next row. A subfolder that no longer exists
                    ' leaves NextFolder as Nothing, and if no saved folder was found PrevFolder is
                    ' Nothing, so errors here land in the Catch.
                    For i = i To dsState.Tables("Folders").Rows.Count - 1
                        Dim nextString As String
                        Try
                            NextFolder = Nothing
                            nextString = CStr(dsState.Tables("Folders").Rows(i).Item(0))
                            Dim x As CShItem

                            For Each x In PrevFolder.ShItem.GetDirectories(True)
                                If x.Path = nextString Then
                                    NextFolder = New ExpComboItem(x, PrevFolder)
                                End If
                            Next

                            expCB.AddItem(NextFolder, True)
                            PrevFolder = NextFolder
                        Catch
                            ' On failure the combo's root directory is assigned again and its
                            ' startup directory restored, and a fixed 100 by 100 size is returned
                            ' instead of the saved one; sorting and size are not read.
                            Dim startdir As ExpTree.StartDir
                            startdir = expCB.StartUpDirectory
                            expCB.RootDirectory = expCB.RootDirectory
                            expCB.StartUpDirectory = startdir
                            Return New System.Drawing.Size(100, 100)
                        End Try
                    Next

                    Me.expCB.SelectedIndex = expCB.Items.IndexOf(PrevFolder)
                End If
            End If

            Dim so As String

            If loadSortOrder Then
                ' The saved order is compared in lower case against "descending"; any other text
                ' gives Ascending.
                so = dsState.Tables("Sorting").Rows(0).Item(1).ToString.ToLower

                Dim sortingOrder As System.Windows.Forms.SortOrder

                If so = "descending" Then
                    sortingOrder = System.Windows.Forms.SortOrder.Descending
                Else
                    sortingOrder = System.Windows.Forms.SortOrder.Ascending
                End If

                Dim _sortColumn As Integer = CInt(dsState.Tables("Sorting").Rows(0).Item(0))

                ' A saved column below 0 means the list was unsorted, so neither sorting nor
                ' grouping is restored. Grouping uses the sort column, since only the Grouped flag
                ' is saved.
                If _sortColumn > -1 Then
                    expLV.SortByColumn(_sortColumn, sortingOrder, 100)

                    If CBool(dsState.Tables("Sorting").Rows(0).Item(2)) Then
                        expLV.GroupByColumn(_sortColumn)
                    End If
                End If
            End If

            Dim savedSize As System.Drawing.Size

            ' Read by column name rather than by position.
            savedSize = New System.Drawing.Size(CInt(dsState.Tables("Size").Rows(0).Item("Width")), CInt(dsState.Tables("Size").Rows(0).Item("Height")))

            Return savedSize
        Catch ex As Exception
            ' Same fallback as the inner Catch, covering missing tables, unconvertible values or
            ' more saved widths than columns.
            Dim startdir As ExpTree.StartDir
            startdir = expCB.StartUpDirectory
            expCB.RootDirectory = expCB.RootDirectory
            expCB.StartUpDirectory = startdir
            Return New System.Drawing.Size(100, 100)
        End Try
    End Function

    ''' <summary>
    ''' Registry counterpart of LoadState(String), where every value has a default: ViewStyle
    ''' "Details", ColumnTypes {"0","1","2","3"}, no widths, SelectedFolder {""}, which skips the
    ''' folder restore, SortOrder "ascending", SortingColumn 0, Grouped False and a size of 250 by
    ''' 250. An empty key therefore still sorts by column 0 ascending.
    ''' </summary>
    Public Function LoadState(ByVal regkey As Microsoft.Win32.RegistryKey, Optional ByVal loadView As Boolean = True, Optional ByVal loadColumnWidth As Boolean = True, Optional ByVal loadSortOrder As Boolean = True, Optional ByVal loadSelectedFolder As Boolean = True) As System.Drawing.Size
        Try
            If loadView Then
                Dim savedView As Object = regkey.GetValue("ViewStyle", "Details")
                If (savedView = "LargeIcon") Then
                    Me.expLV.View = View.LargeIcon
                ElseIf (savedView = "List") Then
                    Me.expLV.View = View.List
                Else
                    Me.expLV.View = View.Details
                End If
            End If

            Dim i As Integer
            Dim nextString As String

            If loadColumnWidth Then
                ' Each stored text is parsed with CInt and cast to ExpListColumnType, so the
                ' values must be the integer forms SaveState writes.
                Dim colT() As String = CType(regkey.GetValue("ColumnTypes", New String() {"0", "1", "2", "3"}), String())
                Dim columnTypes() As ExpListColumnType
                For i = 0 To colT.Length - 1
                    ReDim Preserve columnTypes(i)
                    columnTypes(i) = CType(CInt(colT(i)), ExpListColumnType)
                Next

                Me.expLV.StartUpColumns = columnTypes

                ' Widths are applied by index after the columns are replaced; more widths than
                ' columns throws into the Catch.
                Dim col() As String = CType(regkey.GetValue("ColumnWidths", New String() {}), String())
                For i = 0 To col.Length - 1
                    Me.expLV.Columns(i).Width = CInt(col(i))
                Next
            End If

            If loadSelectedFolder Then
                If Me.expCB.Items.Count = 0 Then
                    Me.expCB.BuildCombo(CShItem.GetDeskTop, True)
                Else
                    Me.expCB.BuildCombo(CType(expCB.Items(0), ExplorerControls.ExpComboItem).ShItem, True)
                End If

                Dim PrevFolder As ExpComboItem, NextFolder As ExpComboItem
                Dim sel() As String = CType(regkey.GetValue("SelectedFolder", New String() {""}), String())
                Dim LastFolder As String = sel(0)

                If LastFolder <> "" Then
                    If Not Me.expCB.SelectFolder(LastFolder) Then
                        Dim k As Integer = 0
                        Dim allFound As Boolean = True

                        ' SelectedFolder holds the selected folder first, so sel(sel.Length - i)
                        ' walks from the root down as i runs from 1: with {"C:\Docs", "C:\"}, i =
                        ' 1 reads "C:\" and i = 2 reads "C:\Docs". The forward scan with k works
                        ' as in LoadState(String).
                        For i = 1 To sel.Length
                            Do While CType(Me.expCB.Items(k), ExplorerControls.ExpComboItem).ShItem.Path <> sel(sel.Length - i)
                                k += 1
                                If k >= Me.expCB.Items.Count Then
                                    allFound = False
                                    Exit For
                                End If
                            Loop
                            PrevFolder = CType(expCB.Items(k), ExplorerControls.ExpComboItem)
                        Next

                        If allFound Then
                            Me.expCB.SelectedIndex = expCB.Items.IndexOf(PrevFolder)
                        End If

                        ' If the scan found every entry, i is sel.Length + 1 here and nothing is
                        ' added; otherwise it resumes at the first missing entry.
                        For i = i To sel.Length
                            Try
                                NextFolder = Nothing
                                nextString = sel(sel.Length - i)
                                Dim x As CShItem

                                For Each x In PrevFolder.ShItem.GetDirectories(True)
                                    If x.Path = nextString Then
                                        NextFolder = New ExpComboItem(x, PrevFolder)
                                    End If
                                Next

                                expCB.AddItem(NextFolder, True)
                                PrevFolder = NextFolder
                            Catch
                                Dim startdir As ExpTree.StartDir
                                startdir = expCB.StartUpDirectory
                                expCB.RootDirectory = expCB.RootDirectory
                                expCB.StartUpDirectory = startdir
                                Return New System.Drawing.Size(100, 100)
                            End Try
                        Next

                        Me.expCB.SelectedIndex = expCB.Items.IndexOf(PrevFolder)
                    End If
                End If
            End If

            Dim so As String

            If loadSortOrder Then
                so = CStr(regkey.GetValue("SortOrder", "ascending")).ToLower

                Dim sortingOrder As System.Windows.Forms.SortOrder
                If so = "descending" Then
                    sortingOrder = System.Windows.Forms.SortOrder.Descending
                Else
                    sortingOrder = System.Windows.Forms.SortOrder.Ascending
                End If

                ' Defaults to column 0 when the value is absent, unlike a saved -1, which skips
                ' sorting.
                Dim _sortColumn As Integer = CInt(regkey.GetValue("SortingColumn", 0))
                If _sortColumn > -1 Then
                    expLV.SortByColumn(_sortColumn, sortingOrder, 100)

                    If CBool(regkey.GetValue("Grouped", False)) Then
                        expLV.GroupByColumn(_sortColumn)
                    End If
                End If
            End If

            ' The saved size is returned for the caller to apply.
            Return New System.Drawing.Size(CInt(regkey.GetValue("Width", 250)), CInt(regkey.GetValue("Height", 250)))
        Catch ex As Exception
            Dim startdir As ExpTree.StartDir
            startdir = expCB.StartUpDirectory
            expCB.RootDirectory = expCB.RootDirectory
            expCB.StartUpDirectory = startdir
            Return New System.Drawing.Size(100, 100)
        End Try
    End Function

    'Selects folder from the combo and list
    Public Overloads Function SelectFolder(ByVal startDir As ExpTree.StartDir) As Boolean
        Dim item As CShItem
        ' Val on the enum gives its numeric value; 0 selects the desktop, and any other number is
        ' passed as a ShellDll.CSIDL to build the shell item.
        If CInt(Val(startDir)) = 0 Then
            item = CShItem.GetDeskTop
        Else
            item = New CShItem(CType(CInt(Val(startDir)), ShellDll.CSIDL))
        End If
        Return expCB.SelectFolder(item)
    End Function

    'Selects folder from the combo and list
    Public Overloads Function SelectFolder(ByVal item As CShItem) As Boolean
        Return expCB.SelectFolder(item)
    End Function

    'Selects folder from the combo and list
    Public Overloads Function SelectFolder(ByVal path As String) As Boolean
        Return expCB.SelectFolder(path)
    End Function

    'Selects folder from the combo and list
    Public Overloads Sub SelectFolder(ByVal item As ExpComboItem)
        ' IndexOf gives -1 for an item not in the combo, and the selection handler ignores
        ' negative indexes.
        expCB.SelectedIndex = expCB.Items.IndexOf(item)
    End Sub

    'Selects folder from the combo and list
    Public Overloads Sub SelectFolder(ByVal index As Integer)
        expCB.SelectedIndex = index
    End Sub

    'Fills out the ComboBox
    Public Function BuildCombo(ByVal rootItem As CShItem, Optional ByVal sort As Boolean = True) As Boolean
        ' Rebuilding discards the old history, which restarts with the folder selected after the
        ' build; the function always returns True.
        expCB.BuildCombo(rootItem, sort)

        m_backList = New ArrayList
        m_fowardList = New ArrayList

        m_backList.Add(expCB.SelectedItem)

        CheckButtons()
        Return True
    End Function

    'Selects the UpOne folder of the current selected one in the ComboBox
    Public Sub UpOne()
        ' Selecting the parent goes through the combo's selection handler, so it is recorded in
        ' the back history and clears the forward list like any other choice.
        Dim f As ExpComboItem = expCB.SelectedFolder.Parent
        expCB.SelectedIndex = expCB.Items.IndexOf(f)
    End Sub

    'Selects the foward folder in the navigation ArrayList
    Public Sub Foward()
        ' Trace: history [A, B], forward [C]. Setting the index makes the handler append C, giving
        ' [A, B, C], and keep the forward list because m_navigate is True; C is then popped from
        ' forward.
        If m_fowardList.Count > 0 Then
            m_navigate = True
            expCB.SelectedIndex = expCB.Items.IndexOf(m_fowardList(m_fowardList.Count - 1))
            m_fowardList.RemoveAt(m_fowardList.Count - 1)
            CheckButtons()
        End If
    End Sub

    'Selects the back folder in the navigation ArrayList
    Public Sub Back()
        ' Needs a selection and at least one earlier entry behind the current one.
        If expCB.SelectedIndex >= 0 And m_backList.Count > 1 Then
            Dim fItem As ExpComboItem = CType(m_backList(m_backList.Count - 1), ExpComboItem)
            m_backList.RemoveAt(m_backList.Count - 1)

            m_fowardList.Add(fItem)

            m_navigate = True

            ' The entry now last is the folder to return to. If it is still in the combo,
            ' selecting it makes the handler append it again, and that duplicate is removed right
            ' after; if it is gone from the combo, the history collapses to just the current
            ' folder.
            Dim index As Integer = expCB.Items.IndexOf(m_backList(m_backList.Count - 1))

            If index <> -1 Then
                expCB.SelectedIndex = index
                m_backList.RemoveAt(m_backList.Count - 1)
            Else
                m_backList.Clear()
                m_backList.Add(expCB.SelectedFolder)
            End If

            CheckButtons()
        End If
    End Sub

    'Checks which buttons need to be enabled in the toolbar
    Private Sub CheckButtons()
        ' Forward is enabled only when the forward stack has entries, and Back only when the
        ' history holds the current folder plus at least one earlier one.
        If m_fowardList.Count < 1 Then
            btnFoward.Enabled = False
        Else
            btnFoward.Enabled = True
        End If

        If m_backList.Count < 2 Then
            btnBack.Enabled = False
        Else
            btnBack.Enabled = True
        End If
    End Sub

    'Back button click code
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Back()
        Sounds.Click()
    End Sub

    'Foward button click code
    Private Sub btnFoward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFoward.Click
        Foward()
        Sounds.Click()
    End Sub

    'UpOne button click code
    Private Sub btnUpOne_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpOne.Click
        UpOne()
        Sounds.Click()
    End Sub

    'Refreshes the folder contents in the Listview
    Public Sub RefreshBrowser()
        ' Reloads the list contents; btnNew calls this so a new folder appears before its label
        ' edit starts.
        expLV.RefreshList()
    End Sub

#End Region

End Class
