' Shows the contents of shell folders in a list view. When an attached ExpTree or ExpCombo selects
' a folder, Fill reads its subfolders and files. AddItems then applies the extension filter and
' the hidden-file and files-only rules, and turns each remaining CShItem into an ExpListItem. A
' list with no tree or combo attached is filled instead through AddItem, AddItems and dropped
' files. A header click clicks that column's sort menu item, and SortByColumn stores the sort
' column and order that GroupByColumn, ClearGroups and the header-arrow thread all read. While
' grouped, the check mark of the show-in-groups item marks the state, groups are cleared before
' and rebuilt after each insert or sort, and right clicks swap the column header menu and the
' current context menu between MouseDown and Popup.
Imports System.ComponentModel
Imports System.Resources
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Globalization
Imports System.Runtime.InteropServices


Public Class ExpList


#Region "p/Invoke"


    ''' <summary>
    ''' These overloads differ only in the lParam type, so each call picks the one that marshals the
    ''' structure it passes by reference. The Integer form serves messages whose lParam is a plain
    ''' number or zero, such as LVM_GETHEADER, LVM_SETTEXTBKCOLOR and LVM_SETSELECTEDCOLUMN.
    ''' </summary>
    Friend Declare Auto Function SendMessage Lib "User32.dll" (ByVal hWnd As IntPtr, _
            ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    Friend Declare Auto Function SendMessage Lib "User32.dll" (ByVal hWnd As IntPtr, _
        ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As LVCOLUMN) As IntPtr

    Friend Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, _
        ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As LVBKIMAGE) _
        As Boolean

    Friend Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, _
        ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As LVGROUP) As Boolean

    Friend Declare Auto Function SendMessage Lib "user32.dll" _
        (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, _
        ByRef lParam As LVITEM) As Boolean


    Friend Declare Function ImageList_DrawEx Lib "comctl32" (ByVal hIml As System.IntPtr, _
        ByVal i As Integer, ByVal hdcDst As System.IntPtr, ByVal x As Integer, _
        ByVal y As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal rgbBk As Integer, _
        ByVal rgbFg As Integer, ByVal fStyle As Integer) As Integer

#End Region


#Region " Structures "
    'i may not be using all of these structures.
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto, Pack:=8)> _
    Public Structure LVCOLUMN
        ''' <summary>
        ''' The field order must match the native column layout, because the structure is passed by
        ''' reference with LVM_SETCOLUMN. SetSortIcon fills mask, fmt and iImage with meaning and
        ''' zeros the rest.
        ''' </summary>
        Public mask As Integer
        Public fmt As Integer
        Public cx As Integer
        Public pszText As IntPtr
        Public cchTextMax As Integer
        Public iSubItem As Integer
        Public iImage As Integer
        Public iOrder As Integer
    End Structure

    Public Structure LVGROUP
        ''' <summary>
        ''' Must hold the marshalled size of the whole structure; SetGroup sets it with
        ''' Marshal.SizeOf after filling the other fields.
        ''' </summary>
        Friend cbSize As Integer
        Friend mask As Integer
        ''' <summary>
        ''' The header text is marshalled as a wide string for LVM_INSERTGROUP, and cchHeader
        ''' carries its length.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Friend pszHeader As String
        Friend cchHeader As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Friend pszFooter As String
        Friend cchFooter As Integer
        Friend iGroupId As Integer
        Friend stateMask As Integer
        Friend state As Integer
        Friend uAlign As Integer
    End Structure

    Structure LVITEM
        ''' <summary>
        ''' AddItemToGroup fills only mask, iItem and iGroupId; with LVIF_GROUPID as the only mask
        ''' bit, the control reads no other field.
        ''' </summary>
        Friend mask As Integer
        Friend iItem As Integer
        Friend iSubItem As Integer
        Friend state As Integer
        Friend stateMask As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Friend pszText As String
        Friend cchTextMax As String
        Friend iImage As Integer
        Friend lParam As Integer
        Friend iIndent As Integer
        Friend iGroupId As Integer
        Friend cColumns As Integer
        Friend puColumns As Integer
    End Structure

    Friend Structure LVBKIMAGE
        ''' <summary>
        ''' Selects the image source. LVBKIF_SOURCE_NONE removes the image, while LVBKIF_SOURCE_URL
        ''' makes the control load pszImage, placed by the two percentage offsets.
        ''' </summary>
        Friend ulFlags As Integer
        Friend hbm As IntPtr
        Friend pszImage As String
        Friend cchImageMax As Integer
        Friend xOffsetPercent As Integer
        Friend yOffsetPercent As Integer
    End Structure

    Public Structure NMHDR
        ''' <summary>
        ''' Read from a notification's lParam in WndProc, where only code is examined.
        ''' </summary>
        Public hwndFrom As Integer
        Public idFrom As Integer
        Public code As Integer
    End Structure

#End Region

#Region " Constants "

    ''' <summary>
    ''' List-view messages are offsets from LVM_FIRST. For example, LVM_SETITEM is &amp;H1000 + 6 =
    ''' &amp;H1006, and LVM_ENABLEGROUPVIEW is &amp;H1000 + 157 = &amp;H109D.
    ''' </summary>
    Friend Const LVM_FIRST As Integer = &H1000
    Friend Const LVM_SETITEMSTATE As Integer = LVM_FIRST + 43
    Friend Const LVM_SETBKIMAGE As Integer = LVM_FIRST + 68
    Friend Const LVM_SETTEXTBKCOLOR As Integer = LVM_FIRST + 38
    Friend Const LVM_ENABLEGROUPVIEW As Integer = LVM_FIRST + 157
    Friend Const LVM_INSERTGROUP As Integer = LVM_FIRST + 145
    Friend Const LVM_REMOVEALLGROUPS As Integer = LVM_FIRST + 160
    Friend Const LVM_SETITEM As Integer = LVM_FIRST + 6
    Friend Const LVM_SETSELECTEDCOLUMN As Integer = LVM_FIRST + 140
    ''' <summary>
    ''' Written as plain values; they equal LVM_FIRST + 31 and LVM_FIRST + 26.
    ''' </summary>
    Friend Const LVM_GETHEADER As Integer = &H101F
    Friend Const LVM_SETCOLUMN As Integer = &H101A
    Friend Const LVM_SETEXTENDEDLISTVIEWSTYLE As Integer = LVM_FIRST + 54
    Friend Const WM_PAINT As Integer = &HF
    Friend Const WM_NOTIFY As Integer = &H4E
    Friend Const WM_USER As Integer = &H400
    Friend Const OCM_BASE As Integer = &H2000
    ''' <summary>
    ''' &amp;H2000 + &amp;H4E gives &amp;H204E, the message under which a WM_NOTIFY sent to the
    ''' parent is reflected back to this control; WndProc matches on it.
    ''' </summary>
    Friend Const OCM_NOTIFY As Integer = OCM_BASE + WM_NOTIFY
    Friend Const NM_CUSTOMDRAW As Integer = -12
    Friend Const CDRF_DODEFAULT As Integer = &H0
    Friend Const LVGS_NORMAL As Integer = 0
    Friend Const LVGF_GROUPID As Integer = &H10
    Friend Const LVGF_HEADER As Integer = &H1
    Friend Const LVGF_STATE As Integer = &H4
    Friend Const LVIF_GROUPID As Integer = &H100
    Friend Const LVIF_STATE As Integer = &H8
    Friend Const LVIS_SELECTED As Integer = &H2
    Friend Const LVIS_FOCUSED As Integer = &H1
    Friend Const LVIS_CUT As Integer = &H4
    Friend Const LVBKIF_SOURCE_NONE As Integer = &H0
    Friend Const LVBKIF_SOURCE_URL As Integer = &H2
    Friend Const LVBKIF_STYLE_TILE As Integer = &H10
    Friend Const LVBKIF_STYLE_NORMAL As Integer = &H0
    Friend Const HDM_SETIMAGELIST As Integer = 4616
    Friend Const LVCF_FMT As Integer = 1
    Friend Const LVCF_IMAGE As Integer = &H10
    Friend Const LVCFMT_IMAGE As Integer = &H800
    Friend Const LVCF_BITMAP_ON_RIGHT As Integer = &H1000
    Friend Const LVCF_STRING As Integer = &H4000
    Friend Const LVS_EX_LABELTIP As Integer = &H4000
    Friend Const ILD_NORMAL As Integer = &H0
    Friend Const ILD_TRANSPARENT As Integer = &H1
    Friend Const ILD_BLEND25 As Integer = &H2
    Friend Const ILD_SELECTED As Integer = &H4
    Friend Const ILD_MASK As Integer = &H10
    Friend Const ILD_IMAGE As Integer = &H20
    ''' <summary>
    ''' Passed as lParam with LVM_SETTEXTBKCOLOR, so item labels get no background fill over a
    ''' background image.
    ''' </summary>
    Friend Const CLR_NONE As Integer = -1

#End Region

#Region " Events "

    Public Event FileActivate(sender As Object, e As ExpListItemEventArgs) 'this is for when files are activated
    Public Event FolderActivate(sender As Object, e As ExpListItemEventArgs) 'this is for when folders are activated

    'this is for when the user clicks on a columnheader but prior to it being sorted
    Public Event BeforeSort(sender As Object, e As ExpListSortEventArgs)

    'this is when the list is sorted.
    Public Event AfterSort(sender As Object, e As ExpListSortEventArgs)

    'raised when contents of the list are changed.
    Public Event ItemsAdded(sender As Object, e As ExpListItemsAddedEventArgs)

    'raised when the folder whose contents are being drawn changes
    Public Event SelectedFolderChanged(sender As Object, e As EventArgs)

#End Region

#Region " Properties "

    'these are the properties that are not to be shown in the designer
    'they will be set via the private members.

    <Category("Display"),Description("Physical path of the background image to be used.")> _
    Public Property BackgroundImage() As String
        Get
            Return m_backgroundimage
        End Get

        Set(ByVal value As String)
            ' Setting the path applies it at once with the current alignment; an empty string
            ' removes any image.
            m_backgroundimage = value
            SetListViewBackgroundImage(value, m_backgroundImageAlignment)
        End Set
    End Property

    Public Property BackgroundImagePosition() As ContentAlignment
        Get
            Return m_backgroundImageAlignment
        End Get
        Set(ByVal value As ContentAlignment)
            m_backgroundImageAlignment = value
            ' The alignment is re-applied only when a path is set; otherwise it is just stored for
            ' the next BackgroundImage assignment.
            If Len(m_backgroundimage) > 0 Then
                SetListViewBackgroundImage(m_backgroundimage, m_backgroundImageAlignment)
            End If
        End Set
    End Property

    <Browsable(False)> Public Property Columns() As ExpListColumnCollection
        Get
            Return m_columns
        End Get
        Set(ByVal value As ExpListColumnCollection)
            m_columns = value
        End Set
    End Property

    <Browsable(False)> Public Property Items() As ExpListItemCollection
        Get
            Return m_items
        End Get
        Set(ByVal value As ExpListItemCollection)
            m_items = value
        End Set
    End Property

    <Browsable(False)> Public Property SelectedItems() As SelectedExpListItemCollection
        Get
            Return m_selectedItems
        End Get
        Set(ByVal value As SelectedExpListItemCollection)
            m_selectedItems = value
        End Set
    End Property

    'the OverRidable ContextMenu i have to Override the contextmenu because the user 
    'will assign the default contextmenu to one of the menuitems
    'if i overrode the visibility of m_defaultContextMenu that wouldnt work.
    <Browsable(False)> Overrides Property ContextMenu() As System.Windows.Forms.ContextMenu
        Get
            Return m_currentContextMenu
        End Get
        Set(ByVal value As System.Windows.Forms.ContextMenu)
            ' The assigned menu is always stored as the current menu. When column changes are
            ' allowed, the base control shows the column header menu instead, and
            ' ExpList_MouseDown swaps the stored menu in on a right click.
            m_currentContextMenu = value
            If Me.m_allowColumnChanges Then
                MyBase.ContextMenu = Me.columnContextMenu
            Else
                MyBase.ContextMenu = Me.m_currentContextMenu
            End If
        End Set
    End Property

#End Region

#Region " Custom Properties "

    <Category("Controls"), Description("Combo Box to determine the contents of the list.")> _
    Public Property ExplorerCombo() As ExpCombo
        Get
            Return m_expcombo
        End Get
        Set(ByVal value As ExpCombo)
            ' Nothing is ignored, so assigning Nothing does not unbind the combo.
            If IsNothing(value) Then Return
            m_expcombo = value
            ' isMyComputer is cleared here; Fill sets it again for the combo's folder.
            isMyComputer = False
            ' The list is filled at once from the combo's selected folder, if any. The tree
            ' binding is then dropped, and because both fields are WithEvents, the tree's node
            ' selections stop reaching this list.
            If m_expcombo.SelectedIndex > -1 Then Fill(m_expcombo.SelectedItem.ShItem)
            m_expTree = Nothing
        End Set
    End Property

    <Category("Controls"), Description("Tree view to determine the contents of the list.")> _
    Public Property ExplorerTree() As ExpTree
        Get
            Return m_expTree
        End Get
        Set(ByVal value As ExpTree)
            If IsNothing(value) Then Return
            m_expTree = value
            isMyComputer = False
            ' As with the combo: the list fills from the tree's selected node, if any, and the
            ' combo binding is dropped.
            If Not IsNothing(m_expTree.SelectedItem) Then Fill(m_expTree.SelectedItem)
            m_expcombo = Nothing
        End Set
    End Property

    <Category("Options"), Description("Filter file types.")> _
    Public Property Extensions() As String()
        Get
            Return m_filter
        End Get
        Set(ByVal value As String())
            ' Nothing, a Nothing first entry, "*" or "*.*" all become one blank entry, which both
            ' Filter overloads treat as letting every item through. {"*.txt","*.log"} is kept as
            ' given. Only the first entry is examined, so {"*.txt","*"} still filters to text
            ' files.
            If IsNothing(value) Then
                m_filter = New String() {""}
            ElseIf IsNothing(value(0)) Then
                m_filter = New String() {""}
            ElseIf value(0).Trim = "*" Or value(0).Trim = "*.*" Then
                m_filter = New String() {""}
            Else
                m_filter = value
            End If
        End Set
    End Property

    <Category("Options"), Description("Determines if the list can be sorted by clicking the column headers.")> _
    Public Property Sortable() As Boolean
        Get
            Return m_sortable
        End Get
        Set(ByVal value As Boolean)
            m_sortable = value
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property SortOrder() As SortOrder
        Get
            Return m_sortOrder
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SortColumn() As Integer
        Get
            Return m_sortColumn
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property Grouped() As Boolean
        Get
            ' Grouping state is read from the check mark of the show-in-groups menu item, which
            ' GroupByColumn, ClearGroups and its Click handler keep in step.
            Return m_showInGroups.Checked
        End Get
    End Property

    <Category("Options"), Description("Include sub-folders in GetFiles() method.")> _
    Public Property SubFolders() As Boolean
        Get
            Return m_subFolders
        End Get
        Set(ByVal value As Boolean)
            m_subFolders = value
        End Set
    End Property

    <Category("Options"), Description("Only add files to the list.")> _
    Public Property FilesOnly() As Boolean
        Get
            Return m_filesOnly
        End Get
        Set(ByVal value As Boolean)
            m_filesOnly = value
        End Set
    End Property

    <Category("Options"), Description("Add hidden files to the list.")> _
    Public Property ShowHiddenFiles() As Boolean
        Get
            Return m_showHiddenFiles
        End Get
        Set(ByVal value As Boolean)
            m_showHiddenFiles = value
        End Set
    End Property

    <Category("Options"), Description("Choose Language.")> _
    Public Property Language() As Language
        Get
            Return m_language
        End Get
        Set(ByVal value As Language)
            ' An unchanged value returns early, so the menu is not rebuilt for nothing.
            If m_language = value Then Return
            m_language = value
            Select Case value
                Case Language.English
                    ' The UI culture is set for the whole calling thread, which changes the
                    ' resource strings SetupContextMenu loads and any other lookup on that thread.
                    ' The menu is rebuilt and the control repainted so the new texts appear.
                    Thread.CurrentThread.CurrentUICulture = New CultureInfo("en")
                    SetupContextMenu()
                    Me.Refresh()
                Case Language.Deutsch
                    Thread.CurrentThread.CurrentUICulture = New CultureInfo("de")
                    SetupContextMenu()
                    Me.Refresh()
                Case Language.OperatingSystem
                    ' Maps the UI culture back to the thread's formatting culture.
                    Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentCulture
                    SetupContextMenu()
                    Me.Refresh()
            End Select
        End Set
    End Property

    <Category("Options"), Description("Open files when activated.")> _
    Public Property FileOpenOnActivate() As Boolean
        Get
            Return m_fileOpenOnActivate
        End Get
        Set(ByVal value As Boolean)
            m_fileOpenOnActivate = value
        End Set
    End Property

    <Category("Options"), Description("Open folders when activated.")> _
    Public Property FolderOpenOnActivate() As Boolean
        Get
            Return m_folderOpenOnActivate
        End Get
        Set(ByVal value As Boolean)
            m_folderOpenOnActivate = value
        End Set
    End Property

    <Category("Controls"), _
    Description("Default ContextMenu for the ListView.")> _
    Public ReadOnly Property DefaultContextMenu() As ContextMenu
        Get
            Return m_defaultContextMenu
        End Get
    End Property

    <Category("Options"), _
       Description("Columns to be shown in the ListView on StartUp.")> _
    Public Property StartUpColumns() As ExpListColumnType()
        Get
            Return m_startUpColumns
        End Get
        Set(ByVal value As ExpListColumnType())
            ' Assigning the array rebuilds all columns immediately through SetUpColumns.
            m_startUpColumns = value
            SetUpColumns(value)
        End Set
    End Property

    <Category("Options"), Description("Allow the user to change the available columns by activating the ColumnHeaderContextMenu.")> _
    Public Property AllowColumnChanges() As Boolean
        Get
            Return m_allowColumnChanges

        End Get
        Set(ByVal value As Boolean)
            ' Only stored here: the base control's menu follows the new value at the next
            ' ContextMenu assignment. The mouse-down and popup handlers read the value on every
            ' right click.
            m_allowColumnChanges = value
        End Set
    End Property
#End Region

#Region " Private Member Variables "

#Region " Properties "
    'Background Image
    Private m_backgroundimage As String
    Private m_backgroundImageAlignment As ContentAlignment

    'inherited properties
    Private m_columns As ExpListColumnCollection
    Private m_items As ExpListItemCollection
    Private m_selectedItems As SelectedExpListItemCollection

#End Region

    ''' <summary>
    ''' Checked on activation. When it is set, ExpList_ItemActivate reloads the list, reselects
    ''' items by their text and clears the flag.
    ''' </summary>
    Public m_ListNeedsReloading As Boolean
    Private WithEvents m_expCombo As ExpCombo    'need to declare it WithEvents 
    'to handle the SelectedIndexChanged Event
    Private WithEvents m_expTree As ExpTree    'need to declare it WithEvents 
    'to handle the ExpTreeNodeSelected Event

    Dim rm As ResourceManager
    ''' <summary>
    ''' Milliseconds SetSortIcon sleeps before drawing the header arrows. SortByColumn writes it on
    ''' the UI thread; the worker thread reads it and resets it to 0.
    ''' </summary>
    Private m_columnHeaderImageDelay As Integer

    Private m_groupingColumn As Integer
    ''' <summary>
    ''' Set by Fill when the shown folder is the drives folder, cleared when a tree or combo is
    ''' bound, and passed to the comparer GroupByColumn uses.
    ''' </summary>
    Friend isMyComputer As Boolean
    ''' <summary>
    ''' Snapshot of the current menu's items, taken at right mouse down and re-added in the Popup
    ''' handler.
    ''' </summary>
    Private m_menuItems As ArrayList

    Private WithEvents m_currentContextMenu As ContextMenu

    Private m_showhiddenEvent As ManualResetEvent
    Private m_showHiddenThread As Thread
#End Region

#Region " Properties and Collections "

    Private m_columnHeaderName As ExpListColumn
    Private m_columnHeaderFreeSpace As ExpListColumn
    Private m_columnHeaderPath As ExpListColumn
    Private m_columnHeaderSize As ExpListColumn
    Private m_columnHeaderType As ExpListColumn
    Private m_columnHeaderModifyDate As ExpListColumn
    Private m_columnHeaderCreatedDate As ExpListColumn

#End Region

#Region " Sort and filter Options "

    ''' <summary>
    ''' Its Checked state is the grouping flag that AddItem, AddItems and SortByColumn consult to
    ''' clear groups before a change and rebuild them after.
    ''' </summary>
    Private WithEvents m_showInGroups As MenuItem
    Private m_filter As String()
    Private m_sortable As Boolean
    ''' <summary>
    ''' The last applied sort order and column; SetSortIcon, ClearGroups and GroupByColumn read
    ''' them.
    ''' </summary>
    Private m_sortOrder As SortOrder
    Private m_sortColumn As Integer
    Private m_subFolders As Boolean
    Private m_filesOnly As Boolean
    Private m_showHiddenFiles As Boolean
    Private m_language As Language
    Private m_fileOpenOnActivate As Boolean
    Private m_folderOpenOnActivate As Boolean

#End Region

#Region " Context Menu "

    Private WithEvents m_viewMenu As MenuItem
    Private WithEvents m_details As MenuItem
    Private WithEvents m_list As MenuItem
    Private WithEvents m_icons As MenuItem
    Private WithEvents m_selectAll As MenuItem
    Private WithEvents m_remove As MenuItem
    Private WithEvents m_removeAll As MenuItem
    Private WithEvents m_open As MenuItem
    Private WithEvents m_spacer1, m_spacer2, m_spacer3, m_spacer4 As MenuItem

    'done this way because if you set it in the designer
    'then cannot Streamline the serialize code outside of the InitializeComponent() method.
    Private WithEvents m_defaultContextMenu As ContextMenu
    Private m_startUpColumns As ExpListColumnType()
    Private m_allowColumnChanges As Boolean

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Array.IndexOf gives a column's place in the requested array, or -1 when the type is absent.
    ''' For {Name, Type}, Name gets 0, Type gets 1 and the other five get -1. All seven columns are
    ''' created on every call.
    ''' </summary>
    Private Sub SetUpColumns(ByVal columnTypes() As ExpListColumnType)

        ' Clearing first keeps repeated calls, such as each StartUpColumns assignment, from piling
        ' up headers.
        Columns.Clear()
        ' The new columns below bring entries of their own into the column header menu.
        columnContextMenu.MenuItems.Clear()

        m_columnHeaderName = New ExpListColumn(Me, ExpListColumnType.Name, _
                                Array.IndexOf(columnTypes, ExpListColumnType.Name))

        m_columnHeaderSize = New ExpListColumn(Me, ExpListColumnType.Size, _
                                Array.IndexOf(columnTypes, ExpListColumnType.Size))

        m_columnHeaderType = New ExpListColumn(Me, ExpListColumnType.Type, _
                                Array.IndexOf(columnTypes, ExpListColumnType.Type))

        m_columnHeaderFreeSpace = New ExpListColumn(Me, ExpListColumnType.FreeSpace, _
                                Array.IndexOf(columnTypes, ExpListColumnType.FreeSpace))

        m_columnHeaderModifyDate = New ExpListColumn(Me, ExpListColumnType.Modified, _
                                Array.IndexOf(columnTypes, ExpListColumnType.Modified))

        m_columnHeaderCreatedDate = New ExpListColumn(Me, ExpListColumnType.Created, _
                                Array.IndexOf(columnTypes, ExpListColumnType.Created))

        m_columnHeaderPath = New ExpListColumn(Me, ExpListColumnType.Path, _
                                Array.IndexOf(columnTypes, ExpListColumnType.Path))

        ' Default widths in pixels. Size and free space are right-aligned, which SetSortIcon
        ' carries into the header format.
        m_columnHeaderName.Width = 130
        m_columnHeaderSize.Width = 80
        m_columnHeaderSize.TextAlign = HorizontalAlignment.Right
        m_columnHeaderFreeSpace.Width = 80
        m_columnHeaderFreeSpace.TextAlign = HorizontalAlignment.Right
        m_columnHeaderType.Width = 90
        m_columnHeaderModifyDate.Width = 85
        m_columnHeaderCreatedDate.Width = 85
        m_columnHeaderPath.Width = 185

        ' Reassigning through the overridden property re-applies the choice between the column
        ' header menu and the current menu.
        Me.ContextMenu = m_currentContextMenu

    End Sub

    ''' <summary>
    ''' Rebuilds the default and column menus with fresh MenuItem objects, so every text comes from
    ''' the current UI culture. Each column field is checked for Nothing, so the method also runs
    ''' before any column exists.
    ''' </summary>
    Private Sub SetupContextMenu()

        ' Where the default menu is the one shown, the rebuilt one is shown instead.
        Dim showsDefault As Boolean = m_currentContextMenu Is m_defaultContextMenu
        m_defaultContextMenu = New ContextMenu
        columnContextMenu = New ContextMenu


        m_showInGroups = New MenuItem
        m_open = New MenuItem
        m_spacer1 = New MenuItem
        m_spacer2 = New MenuItem
        m_spacer3 = New MenuItem
        m_spacer4 = New MenuItem
        m_selectAll = New MenuItem
        m_removeAll = New MenuItem
        m_remove = New MenuItem
        m_viewMenu = New MenuItem
        m_details = New MenuItem
        m_list = New MenuItem
        m_icons = New MenuItem
        sortMenu = New MenuItem

        ' Setting Index moves an item within its parent menu, so the Index values below fix the
        ' final order rather than this AddRange order. Remove ends at position 3, above Remove All
        ' at 4.
        m_defaultContextMenu.MenuItems.AddRange(New MenuItem() {m_open, m_spacer1, _
                         m_selectAll, m_removeAll, m_remove, m_spacer2, m_viewMenu, _
                         m_spacer3, sortMenu})

        m_open.Text = rm.GetString("Open")
        m_selectAll.Text = rm.GetString("Select_All")
        m_removeAll.Text = rm.GetString("Remove_All")
        m_remove.Text = rm.GetString("Remove")
        m_viewMenu.Text = rm.GetString("View")
        m_details.Text = rm.GetString("Details")
        m_list.Text = rm.GetString("List")
        m_icons.Text = rm.GetString("Icons")
        sortMenu.Text = rm.GetString("SortBy")
        m_showInGroups.Text = rm.GetString("ShowInGroups")
        ' Grouping needs a sort column, so the item stays disabled until SortByColumn runs with a
        ' non-negative index.
        If m_sortColumn < 0 Then m_showInGroups.Enabled = False

        m_spacer1.Text = "-"
        m_spacer2.Text = "-"
        m_spacer3.Text = "-"
        m_spacer4.Text = "-"
        m_open.Index = 0
        m_spacer1.Index = 1
        m_selectAll.Index = 2
        m_remove.Index = 3
        m_removeAll.Index = 4
        m_spacer2.Index = 5
        m_viewMenu.Index = 6
        m_viewMenu.MenuItems.AddRange(New MenuItem() {m_details, m_list, m_icons})
        m_spacer3.Index = 7
        sortMenu.Index = 8
        ' Grouping relies on list-view group messages, so the spacer and grouping item join the
        ' sort submenu only on XP or later.
        If ShellDll.IsXpOrAbove Then
            sortMenu.MenuItems.AddRange(New MenuItem() {m_spacer4, m_showInGroups})
        End If
        m_details.Index = 0
        m_list.Index = 1
        m_icons.Index = 2
        m_details.RadioCheck = True
        m_list.RadioCheck = True
        m_icons.RadioCheck = True

        ' The columns' entries move into the rebuilt menus, with texts of the current language.
        For Each column As ExpListColumn In New ExpListColumn() {m_columnHeaderName, m_columnHeaderSize, _
                m_columnHeaderType, m_columnHeaderFreeSpace, m_columnHeaderModifyDate, _
                m_columnHeaderCreatedDate, m_columnHeaderPath}
            If Not IsNothing(column) Then column.SetupMenuItems()
        Next
        ' Each column's sort item is inserted at the column's index. In header order, each insert
        ' pushes the spacer and grouping item down, so the sort entries follow header order and
        ' come before them.
        For Each column As ExpListColumn In Columns
            sortMenu.MenuItems.Add(column.Index, column.SortMenuItem)
        Next
        If showsDefault Then
            Me.ContextMenu = m_defaultContextMenu
        Else
            Me.ContextMenu = m_currentContextMenu
        End If

    End Sub

    ''' <summary>
    ''' Loads a 16×16 image list from the control's resources. SetSortIcon hands it to the header,
    ''' using image 0 for ascending and image 1 for descending.
    ''' </summary>
    Private Sub SetupImageList()
        Dim resources As New System.Resources.ResourceManager(GetType(ExpList))
        Me.images = New System.Windows.Forms.ImageList(Me.m_components)
        Me.images.ImageSize = New System.Drawing.Size(16, 16)
        Me.images.ImageStream = CType(resources.GetObject("images.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.images.TransparentColor = System.Drawing.Color.Transparent
    End Sub

    ''' <summary>
    ''' Replaces each "%" followed by two hex digits with that byte's ISO-8859-1 character. For
    ''' "a%20b", "%" is found at 1, "&amp;H20" parses to 32, the space replaces three characters to
    ''' give "a b", and the search resumes at 2. A "%" with fewer than two characters after it, or
    ''' with non-hex characters, makes Substring or CByte throw.
    ''' </summary>
    Public Shared Function DecodeURL(ByVal url As String) As String

        ' Text without any "%" is returned as it is.
        If url.LastIndexOf("%"c) = -1 Then Return url
        Dim res As String
        Dim start As Integer = 0

        While True
            Dim index As Integer = url.IndexOf("%"c, start)
            If index = -1 Then Exit While
            ' The "&H" prefix makes CByte read the two characters as hexadecimal.
            res = "&H" & url.Substring(index + 1, 2)

            res = System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(New Byte() {CByte(res)})
            ' Only this escape is replaced, and the search goes on after the character it gave,
            ' so a decoded "%" is not decoded again.
            url = url.Substring(0, index) & res & url.Substring(index + 3)
            start = index + 1
        End While

        Return url

    End Function

    ''' <summary>
    ''' Replaces the list's items with the folder's contents, folders first and then files, each
    ''' group sorted on its own.
    ''' </summary>
    Private Sub Fill(ByVal CSI As CShItem)

        Dim folders As New ArrayList
        Dim files As New ArrayList

        ' Compares by path against a new item for the drives folder. On a match, only directories
        ' are fetched and isMyComputer is set for grouping.
        If CSI.Path = New CShItem(ShellDll.CSIDL.DRIVES).Path Then
            isMyComputer = True
            folders = CSI.GetDirectories(False)
        Else
            isMyComputer = False
            folders = CSI.GetDirectories(True)
            files = CSI.GetFiles()
        End If

        Dim number As Integer = folders.Count + files.Count
        ' Each list is sorted before joining, so folders stay ahead of files whatever their
        ' comparison gives.
        If number > 0 Then
            folders.Sort()
            files.Sort()
            Dim allItems As New ArrayList(number)
            allItems.AddRange(folders)
            allItems.AddRange(files)
            Me.Items.Clear()
            ' AddItems applies the extension filter and the hidden-file and files-only rules, so
            ' Fill does no filtering itself.
            Me.AddItems(allItems)
        Else
            ' An empty folder still clears the previous folder's items.
            Items.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Runs when the bound tree selects a node. BeginUpdate and EndUpdate suspend drawing during
    ''' the refill, and SelectedFolderChanged is raised after the items are in place, so handlers
    ''' see the new contents.
    ''' </summary>
    Private Sub AfterNodeSelect(ByVal pathName As String, ByVal CSI As CShItem) Handles m_expTree.ExpTreeNodeSelected

        BeginUpdate()

        Fill(CSI)
       
        RaiseEvent SelectedFolderChanged(Me, New EventArgs)


        EndUpdate()

    End Sub

    Public Sub m_expCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_expCombo.SelectedIndexChanged

        ' A negative index means nothing is selected, so the list is left unchanged.
        If m_expCombo.SelectedIndex < 0 Then Return

        BeginUpdate()

        Dim cSI As CShItem = Me.m_expCombo.SelectedItem.ShItem

        Fill(cSI)

        RaiseEvent SelectedFolderChanged(Me, New EventArgs)

        EndUpdate()

    End Sub

    ''' <summary>
    ''' Adds one shell item under the same rules as AddItems. Each early return restores the
    ''' parent's cursor and calls EndUpdate, so BeginUpdate stays balanced.
    ''' </summary>
    Public Sub AddItem(ByVal item As CShItem)

        ' Hidden items are dropped before any UI change unless ShowHiddenFiles is on.
        If item.IsHidden And Not m_showHiddenFiles Then Return

        Dim oldCursor As Cursor = Me.Cursor
        ' The wait cursor is set on the parent container, and only when the list has a parent.
        Dim hadParent As Boolean = Not IsNothing(Me.Parent)

        If hadParent Then Me.Parent.Cursor = Cursors.WaitCursor

        BeginUpdate()

        If item.IsFolder Then
            If m_filesOnly Then 'then we should just add the files only...
                ' The folder itself is not listed; its contents go in through AddFilesFromFolder,
                ' which raises its own ItemsAdded events.
                AddFilesFromFolder(item)
                If hadParent Then Me.Parent.Cursor = oldCursor
                EndUpdate()
                Return
            End If
        Else
            ' Only files go through the extension filter; folders skip it.
            If m_filter.Length > 0 Then
                If Not Filter(item) Then
                    If hadParent Then Me.Parent.Cursor = oldCursor
                    EndUpdate()
                    Return
                End If
            End If
        End If

        Dim isInGroups As Boolean = m_showInGroups.Checked
        ' Groups are dropped before the insert and rebuilt after it, so the new item is placed in
        ' a group along with the rest.
        If isInGroups Then ClearGroups()

        Dim itemToAdd As New ExpListItem(item)
        itemToAdd.ImageIndex = itemToAdd.IconIndex
        itemToAdd.SetItemText(Columns)

        Items.Add(itemToAdd)
        ' A hidden item that gets through is shown in the Cut state to mark it.
        If item.IsHidden Then itemToAdd.State = ExpListItemState.Cut
        If isInGroups Then GroupByColumn(m_sortColumn)

        If hadParent Then Me.Parent.Cursor = oldCursor

        ' Here the event's list holds the new ExpListItem, while AddItems reports the CShItem
        ' objects it added.
        Dim args As New ArrayList
        args.Add(itemToAdd)
        RaiseEvent ItemsAdded(Me, New ExpListItemsAddedEventArgs(args))


       
        EndUpdate()

    End Sub

    ''' <summary>
    ''' Adds a batch of shell items with drawing suspended throughout. Groups are rebuilt once at
    ''' the end rather than per item.
    ''' </summary>
    Public Sub AddItems(ByVal items As ArrayList)

        ' Filtering runs first; ItemsAdded below reports only the items the loop added.
        items = Filter(items)

        Dim oldCursor As Cursor = Me.Cursor
        Dim hadParent As Boolean = Not IsNothing(Me.Parent)

        If hadParent Then Me.Parent.Cursor = Cursors.WaitCursor

        BeginUpdate()

        Dim isInGroups As Boolean = m_showInGroups.Checked
        If isInGroups Then ClearGroups()
       
        Dim newItem As ExpListItem
        Dim added As New ArrayList
        For Each shItem As CShItem In items
            ' The same per-item rules as AddItem apply. Hidden items are skipped unless shown,
            ' folders are expanded into their files when FilesOnly is on, and hidden survivors are
            ' marked Cut.
            If shItem.IsHidden And Not m_showHiddenFiles Then Continue For
            If shItem.IsFolder And m_filesOnly Then
                ' This call nests another AddItems, and so another BeginUpdate, inside this one;
                ' the list view redraws only when the outermost EndUpdate runs.
                AddFilesFromFolder(shItem)
                Continue For
            End If

            newItem = New ExpListItem(shItem)
            newItem.ImageIndex = newItem.IconIndex
            newItem.SetItemText(Columns)
            Me.Items.Add(newItem)
            added.Add(shItem)
            If shItem.IsHidden Then newItem.State = ExpListItemState.Cut
        Next

        If isInGroups Then GroupByColumn(m_sortColumn)
        If hadParent Then Me.Parent.Cursor = oldCursor

        ' Raised even when nothing was added, with an empty list.
        RaiseEvent ItemsAdded(Me, New ExpListItemsAddedEventArgs(added))

        EndUpdate()
    End Sub

    ''' <summary>
    ''' Builds the shell item from a path, as used for dropped files.
    ''' </summary>
    Public Sub AddItem(ByVal path As String)
        AddItem(New CShItem(path))
    End Sub

    ''' <summary>
    ''' Compares the text after the last dot of the file name, lower-cased, with the trimmed text
    ''' after the last dot of each filter entry. "Report.TXT" gives "txt", and " *.txt " gives
    ''' "txt", so it passes. A name without a dot is compared whole, because LastIndexOf returns -1
    ''' and the substring starts at 0.
    ''' </summary>
    Public Function Filter(ByVal item As CShItem) As Boolean

        ' A blank first entry means no filter, so every item passes.
        If m_filter(0).Trim = "" Then Return True

        For i As Integer = 0 To m_filter.Length - 1
            If item.GetFileName.ToLower.Substring(item.GetFileName.LastIndexOf("."c) + 1) = _
            m_filter(i).ToLower.Substring(m_filter(i).LastIndexOf("."c) + 1).Trim Then
                Return True
            End If
        Next

        Return False
       
    End Function

    ''' <summary>
    ''' Folders are always kept, and files are kept when any entry matches under the same extension
    ''' rule as the single-item overload. With no filter, the same list instance comes back
    ''' unchanged.
    ''' </summary>
    Public Function Filter(ByVal items As ArrayList) As ArrayList

        Dim filteredItems As New ArrayList
        If m_filter(0).Trim = "" Then Return items
        Dim i As Integer
        For Each cSI As CShItem In items
            If cSI.IsFolder Then
                filteredItems.Add(cSI)
            Else
                For i = 0 To m_filter.Length - 1
                    If cSI.GetFileName.ToLower.Substring(cSI.GetFileName.LastIndexOf("."c) + 1) = _
                    m_filter(i).ToLower.Substring(m_filter(i).LastIndexOf("."c) + 1).Trim Then
                        filteredItems.Add(cSI)
                        Exit For
                    End If
                Next
            End If
        Next

        Return filteredItems

    End Function

    Private Sub AddFilesFromFolder(ByVal folder As CShItem)
        'this method adds all files from a given folder.

        Dim folders As New ArrayList
        ' Subfolders are listed only when FilesOnly is off. With SubFolders on, each subfolder is
        ' walked before this folder's own files are added. For a folder A holding a.txt and a
        ' subfolder B holding b.txt, b.txt is added before a.txt.
        folders = folder.GetDirectories(True)
        folders.Sort()
        If Not m_filesOnly Then AddItems(folders)

        If m_subFolders Then
            For Each subfolder As CShItem In folders
                AddFilesFromFolder(subfolder)
            Next
        End If

        Dim files As New ArrayList
        ' This folder's files are added last, sorted, through AddItems, which filters them.
        files = folder.GetFiles()
        files.Sort()
        AddItems(files)
        
    End Sub

    ''' <summary>
    ''' Only the first selected item decides between FileActivate and FolderActivate. When the
    ''' matching open option is off, that event is raised with the original sender and nothing is
    ''' opened.
    ''' </summary>
    Private Sub ExpList_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        'this should open the item that has been activated.
        Dim item As CShItem = SelectedItems(0).ShItem
        If item.IsFolder Then
            If Not m_folderOpenOnActivate Then
                RaiseEvent FolderActivate(sender, New ExpListItemEventArgs(SelectedItems(0)))
                Return
            End If
        Else
            If Not m_fileOpenOnActivate Then
                RaiseEvent FileActivate(sender, New ExpListItemEventArgs(SelectedItems(0)))
                Return
            End If
        End If

        If m_ListNeedsReloading Then
            'we need to remember the selected items
            Dim selectedItemText As New ArrayList
            ' Selection is remembered by display text, because RefreshList can replace the item
            ' objects. After the reload, every item whose text matches is selected again, so equal
            ' names are all reselected.
            For Each itmIndex As Integer In SelectedIndices
                selectedItemText.Add(Items(itmIndex).Text)
            Next
            Me.RefreshList()
            m_ListNeedsReloading = False
            Me.SelectedItems.Clear()
            Dim i As Integer
            For Each itm As ExpListItem In Me.Items
                For i = 0 To selectedItemText.Count - 1
                    Dim sItm As String = CStr(selectedItemText(i))
                    If itm.Text = sItm Then
                        itm.Selected = True
                    End If
                Next
            Next
        End If

        ' Opening comes after any reload, so it acts on the reselected items.
        OpenListItems()
        Sounds.Click()

    End Sub

    ''' <summary>
    ''' A folder opens through the bound tree, else the combo, else by replacing the list's
    ''' contents, and the loop returns at the first folder, so later selected items are not handled.
    ''' Files are started with Process.Start, and any exception from the launch is swallowed.
    ''' </summary>
    Public Sub OpenListItems()

        For Each item As ExpListItem In SelectedItems
            'make sure an item is selected and launch the process
            Dim cSI As CShItem = item.ShItem
            If cSI.IsFolder Then
                If Not IsNothing(m_expTree) Then
                    Me.ExplorerTree.ExpandANode(cSI)
                    Return
                ElseIf Not IsNothing(m_expCombo) Then
                    Me.m_expCombo.SelectFolder(cSI)
                    Return
                Else
                    Me.Items.Clear()
                    Me.AddItems(cSI.GetItems())
                    Return
                End If
            Else
                ' Links are resolved through the shell's link COM object: IPersistFile.Load reads
                ' the link file, and GetPath fills a 260-character buffer with the target. Only a
                ' folder target is acted on, and unlike a plain folder the loop continues
                ' afterwards.
                If cSI.IsLink() Then
                    Dim linkAsType As Type = Type.GetTypeFromCLSID(ShellDll.CLSID_ShellLink)
                    Dim shellLink As ShellDll.IShellLink = DirectCast(Activator.CreateInstance(linkAsType), ShellDll.IShellLink)
                    Dim persistFile As ShellDll.IPersistFile = DirectCast(shellLink, ShellDll.IPersistFile)
                    persistFile.Load(cSI.Path, 0)

                    Dim path As New System.Text.StringBuilder(260)
                    Dim wfd As New ShellDll.WIN32_FIND_DATA()
                    shellLink.GetPath(path, path.Capacity, wfd, ShellDll.SLGP.UNCPRIORITY)

                    If IsNothing(path) = False Then

                        Dim LinkAsItem As New CShItem(path.ToString())

                        If LinkAsItem.IsFolder Then
                            If Not IsNothing(m_expTree) Then
                                Me.ExplorerTree.ExpandANode(LinkAsItem)

                            ElseIf Not IsNothing(m_expCombo) Then
                                Me.m_expCombo.SelectFolder(LinkAsItem)
                            Else
                                Me.Items.Clear()
                                Me.AddItems(LinkAsItem.GetItems())
                            End If

                        End If
                    End If
                Else
                    Try
                        Process.Start(cSI.Path)
                    Catch
                    End Try

                End If
            End If
        Next

    End Sub

    Public Sub RefreshList()

        If Not IsNothing(ExplorerTree) Then 'if this has an expTree 
            'then refresh the tree which should refresh this.
            Me.ExplorerTree.RefreshTree(Nothing)
        ElseIf Not IsNothing(ExplorerCombo) Then
            ' The combo is refreshed first, and the list is then refilled from its selected folder
            ' when that folder has a shell item.
            Me.ExplorerCombo.RefreshCombo()
            If Not IsNothing(m_expCombo.SelectedFolder.ShItem) Then
                Me.Fill(Me.m_expCombo.SelectedFolder.ShItem)
            End If
        Else

            ' A list with no tree or combo bound refreshes only the directory data of folder
            ' items; the visible items are not replaced.
            For Each item As ExpListItem In Me.Items
                If item.ShItem.IsFolder Then
                    item.ShItem.RefreshDirectories()
                End If
            Next
        End If


    End Sub

    Private Sub expList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Pressing F5 refreshes the list when the key is released.
        If e.KeyCode = Keys.F5 Then
            RefreshList()
        End If
    End Sub

    Private Sub expList_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles Me.ColumnClick

        'we need to access the column the user clicked on 
        'and then find out its sortMenuItem so we can click it.
        Me.Columns(e.Column).SortMenuItem.PerformClick()
     
    End Sub

    ''' <summary>
    ''' Sorts by the column at columnIndex in the given order, and does nothing when Sortable is
    ''' off. A negative index unchecks every sort item and returns without sorting. imageDelay
    ''' postpones the header arrows by that many milliseconds.
    ''' </summary>
    Public Sub SortByColumn(ByVal columnIndex As Integer, ByVal order As SortOrder, Optional ByVal imageDelay As Integer = 0)


        If Not m_sortable Then Return
        m_columnHeaderImageDelay = imageDelay
        Dim oldCursor As Cursor = Me.Cursor
        Dim hadParent As Boolean = Not IsNothing(Me.Parent)

        If hadParent Then Me.Parent.Cursor = Cursors.WaitCursor

        BeginUpdate()

        ' BeforeSort gets Nothing as the column when the index is negative, so handlers must allow
        ' for it.
        RaiseEvent BeforeSort(Me, New ExpListSortEventArgs(order, If(columnIndex < 0, Nothing, Columns(columnIndex))))
        Dim i As Integer
        For i = 0 To Columns.Count - 1
            Dim col As ExpListColumn = Columns(i)
            ' Only the sorted column's menu item stays checked.
            If i = columnIndex Then
                col.SortMenuItem.Checked = True
            Else
                col.SortMenuItem.Checked = False
            End If
        Next

        If columnIndex < 0 Then
            If hadParent Then Me.Parent.Cursor = oldCursor
            EndUpdate()
            Return
        Else
            m_showInGroups.Enabled = True
        End If

        Dim isInGroups As Boolean = m_showInGroups.Checked
        ' Groups come off before the sort, because ClearGroups itself re-sorts by the previous
        ' sort column. They are rebuilt for the new column afterwards.
        If isInGroups Then ClearGroups()

        Me.ListViewItemSorter = New ExpListComparer(Me.Columns(columnIndex), order, True, False)
        Me.Sort()
        ' The new sort column and order are stored before regrouping and before the icon thread
        ' starts, since both read them.
        m_sortColumn = columnIndex
        m_sortOrder = order

        If isInGroups Then GroupByColumn(m_sortColumn)

        ' The arrows are drawn by a worker thread that sleeps for the delay and then marshals
        ' back, so this method does not wait for them.
        Dim setIconThread As New Thread(AddressOf SetSortIcon)
        setIconThread.Start()

        ' Highlights the cells of the sorted column.
        SendMessage(Me.Handle, LVM_SETSELECTEDCOLUMN, columnIndex, 0)

        RaiseEvent AfterSort(Me, New ExpListSortEventArgs(m_sortOrder, Columns(columnIndex)))

        If hadParent Then Me.Parent.Cursor = oldCursor
        EndUpdate()

    End Sub

    ''' <summary>
    ''' Runs twice per sort. On the worker thread it sleeps and queues itself on the UI thread; on
    ''' the UI thread the delay has already been reset to 0, so it does not sleep again.
    ''' </summary>
    Private Sub SetSortIcon()
        System.Threading.Thread.Sleep(m_columnHeaderImageDelay)
        m_columnHeaderImageDelay = 0
        ' The header and the image list belong to the list's thread, so the arrows are set there.
        ' A list disposed in the meantime gets none.
        If Me.InvokeRequired Then
            Try
                Me.BeginInvoke(New MethodInvoker(AddressOf SetSortIcon))
            Catch ex As InvalidOperationException
            End Try
            Return
        End If
        Dim lvc As New LVCOLUMN

        Dim iconIndex As Integer
        ' SortOrder.None leaves iconIndex at 0, the ascending image.
        Select Case SortOrder
            Case SortOrder.Ascending
                iconIndex = 0
            Case SortOrder.Descending
                iconIndex = 1
        End Select

        ' Fetches the header control's handle and gives it the image list on every call.
        Dim hwnd As IntPtr = SendMessage(Me.Handle, LVM_GETHEADER, 0, 0)

        SendMessage(hwnd, HDM_SETIMAGELIST, 0, images.Handle.ToInt32)
        Dim bRightAlign As Boolean
        For i As Integer = 0 To Me.Columns.Count - 1

            If Columns(i).TextAlign = HorizontalAlignment.Right Then
                bRightAlign = True
            Else
                bRightAlign = False
            End If

            lvc.mask = LVCF_IMAGE Or LVCF_FMT
            ' CInt(True) is -1, and -1 And 1 gives 1, so right-aligned columns get bit 1 and
            ' others get 0. LVCF_STRING (&H4000) is set on every column. The right-aligned Size
            ' column gets &H4001, or &H5801 when it is the sorted column.
            lvc.fmt = LVCF_STRING Or (CInt(bRightAlign) And LVCF_FMT)
            lvc.iImage = iconIndex
            lvc.cchTextMax = 0
            lvc.cx = 0
            lvc.iOrder = 0
            lvc.iSubItem = 0
            lvc.pszText = IntPtr.Zero

            ' Only the sorted column carries the image flags, with the image on the right, so a
            ' previously sorted column loses its arrow.
            If i = m_sortColumn Then
                lvc.fmt = lvc.fmt Or LVCFMT_IMAGE Or LVCF_BITMAP_ON_RIGHT
            End If

            ' The column index is passed as wParam.
            SendMessage(Me.Handle, LVM_SETCOLUMN, i, lvc)
        Next

    End Sub

    ''' <summary>
    ''' Drops are accepted only when no combo or tree is bound, matching DragEnter. Each dropped
    ''' path goes through AddItem, so the filter and hidden-file rules apply per file.
    ''' </summary>
    Private Sub ExplorerListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        If Not IsNothing(ExplorerCombo) Or Not IsNothing(ExplorerTree) Then Return

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

            For i As Integer = 0 To files.Length - 1
                AddItem(files(i))
            Next

        End If

    End Sub

    Private Sub ExplorerListView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

        If Not IsNothing(ExplorerCombo) Or Not IsNothing(ExplorerTree) Then Return

        ' Without Copy, the effect stays None and the drop is refused.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy

    End Sub

#End Region

#Region " Private Methods "

    Private Sub ExpList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        'this method and the next are used to fix a ui bug with the ListView.ColumnHeaderContext menu
        'when we use the SendMessage function to set the Column header image, the ContextMenu of the columnheaders 
        'by default will get activated on mouseup not mousedown.
        'this means that the whole of the columns will not be available for mousedown .. kind of, so instead
        'i handle the mouse down event of the ListView of the appropriate mouse click (e.Button), then set the ListView.ContextMenu
        'to the ColumnHeaders ContextMenu at that point. (Down).
        'once the menu is shown i set the ContextMenu back to the original, this
        'again fixes the bug whereby on mouse up the columnheader contextmenu gets called after the 
        'mousedown event which would close the one just loaded and resets it.
        If Me.m_allowColumnChanges And e.Button = Windows.Forms.MouseButtons.Right Then
            ' The stored menu is put back on the base control for this click; the Popup handler
            ' switches the base back to the column menu.
            MyBase.ContextMenu = m_currentContextMenu


            'while i am here i will add all of the current menuitems from the currentContextMenu
            'to the m_menuitems arraylist so i can add them back again after the
            'contextmenu of the columnheaders gets collapsed
            Me.m_menuItems = New ArrayList
            For Each menitm As MenuItem In Me.m_currentContextMenu.MenuItems
                m_menuItems.Add(menitm)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Restores the items snapshotted at mouse down. For the default menu, it also sets the view
    ''' check marks and enables or disables entries from the list's state.
    ''' </summary>
    Private Sub m_currentContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_currentContextMenu.Popup
        
        If Me.m_allowColumnChanges Then
            m_currentContextMenu.MenuItems.Clear()
            For Each menuItm As MenuItem In m_menuItems
                m_currentContextMenu.MenuItems.Add(menuItm)
            Next
        End If

        If m_currentContextMenu Is m_defaultContextMenu Then
            m_details.Checked = False
            m_list.Checked = False
            m_icons.Checked = False

            ' One view item is checked to match View; SmallIcon and Tile leave none checked.
            Select Case Me.View
                Case View.Details
                    m_details.Checked = True
                Case View.LargeIcon
                    m_icons.Checked = True
                Case View.List
                    m_list.Checked = True
            End Select

            m_open.Enabled = True
            m_removeAll.Enabled = True
            m_remove.Enabled = True
            m_selectAll.Enabled = True
            sortMenu.Enabled = True


            ' Remove and Remove All are turned off for lists bound to a combo or tree, and for
            ' empty lists.
            If Not IsNothing(Me.ExplorerCombo) Or Not IsNothing(Me.ExplorerTree) Or Me.Items.Count < 1 Then
                m_removeAll.Enabled = False
                m_remove.Enabled = False
            End If

            If Me.Items.Count < 1 Then
                m_selectAll.Enabled = False
                sortMenu.Enabled = False
            End If

            ' With more than one selected item, Open is disabled if any of them is a folder, since
            ' OpenListItems stops at the first folder. A single selection keeps Open enabled.
            Select Case Me.SelectedItems.Count
                Case 0
                    m_open.Enabled = False
                    m_remove.Enabled = False
                Case Is > 1
                    For i As Integer = 0 To Me.SelectedItems.Count - 1
                        If SelectedItems(i).ShItem.IsFolder Then
                            m_open.Enabled = False
                            Exit For
                        End If
                    Next
            End Select
        End If

        ' The base control gets the column menu back, ready for the next right click.
        If Me.m_allowColumnChanges Then
            MyBase.ContextMenu = Me.columnContextMenu
        End If

    End Sub

    Private Sub m_details_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_details.Click

        MyBase.View = View.Details

    End Sub

    Private Sub m_list_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_list.Click

        MyBase.View = View.List

    End Sub

    Private Sub m_icons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_icons.Click

        MyBase.View = View.LargeIcon

    End Sub

    Private Sub m_selectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_selectAll.Click

        For i As Integer = 0 To Me.Items.Count - 1

            Items(i).Selected = True

        Next

    End Sub

    Private Sub m_open_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_open.Click

        OpenListItems()

    End Sub

    Private Sub m_removeAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_removeAll.Click

        ' Only the items are cleared; groups and sort state are left as they are.
        Items.Clear()

    End Sub

    Private Sub m_remove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_remove.Click

        For Each item As ExpListItem In SelectedItems

            Items.Remove(item)

        Next

    End Sub

    Private Sub m_showInGroups_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_showInGroups.Click

        ' Toggles grouping by the current sort column. GroupByColumn and ClearGroups set the check
        ' mark themselves, and the assignments here repeat it.
        If m_showInGroups.Checked Then
            ClearGroups()

            m_showInGroups.Checked = False
        Else
            GroupByColumn(m_sortColumn)

            m_showInGroups.Checked = True
        End If

    End Sub

    Private Sub ExpList_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        If Me.Visible Then
            ' Each time the list becomes visible, its image lists are reassigned through
            ' SystemImageListManager, once with True and once with False as the second argument.
            SystemImageListManager.SetListViewImageList(Me, True, False)
            SystemImageListManager.SetListViewImageList(Me, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Maps the nine alignments to percentage offsets: left and top give 0, center and middle give
    ''' 50, right and bottom give 100, so BottomRight gives 100,100. An empty path clears the image.
    ''' Returns the result of LVM_SETBKIMAGE.
    ''' </summary>
    Private Function SetListViewBackgroundImage(ByVal backImage As String, ByVal alignment As ContentAlignment) As Boolean

        Dim offx As Integer
        Dim offy As Integer
        Select Case alignment
            Case ContentAlignment.BottomCenter
                offx = 50
                offy = 100
            Case ContentAlignment.BottomLeft
                offx = 0
                offy = 100
            Case ContentAlignment.BottomRight
                offx = 100
                offy = 100
            Case ContentAlignment.MiddleCenter
                offx = 50
                offy = 50
            Case ContentAlignment.MiddleLeft
                offx = 0
                offy = 50
            Case ContentAlignment.MiddleRight
                offx = 100
                offy = 50
            Case ContentAlignment.TopCenter
                offx = 50
                offy = 0
            Case ContentAlignment.TopLeft
                offx = 0
                offy = 0
            Case ContentAlignment.TopRight
                offx = 100
                offy = 0
        End Select

        Dim bkImage As New LVBKIMAGE
        If backImage = "" Then
            'Then Set the Style to None.
            bkImage.ulFlags = LVBKIF_SOURCE_NONE
        Else
            ' The path gets an explicit terminating null character, and cchImageMax counts it, so
            ' "back.bmp" (8 characters) gives 9.
            bkImage.pszImage = backImage & Convert.ToChar(0)
            bkImage.cchImageMax = Len(bkImage.pszImage)

            bkImage.ulFlags = LVBKIF_SOURCE_URL
            bkImage.xOffsetPercent = offx
            bkImage.yOffsetPercent = offy
        End If

        ' The text background is set to none, so item labels do not cover the image.
        SendMessage(Me.Handle, LVM_SETTEXTBKCOLOR, 0, CLR_NONE) 'transparent backcolor
        Return SendMessage(Me.Handle, LVM_SETBKIMAGE, 0, bkImage)

    End Function

    Public Function GroupByColumn(ByVal columnIndex As Integer) As Boolean
        'the i use sendmessage to accomplish a winXp Grouping effect 
        'in the listview. if i used microsofts managed lv1 it caused a winforms error
        'so i just went about it another way by using sendmessage to change the drawing style

        Dim col As ExpListColumn = Columns(columnIndex)
        Dim colType As ExpListColumnType = col.ColumnType

        Dim groupNames As New ArrayList
        Dim s As String
        Dim hadparent As Boolean = Not IsNothing(Me.Parent)
        Dim oldCursor As Cursor = Me.Cursor
        If hadparent Then Me.Parent.Cursor = Cursors.WaitCursor
        BeginUpdate()
        Dim i As Integer

        Dim itemGroups As New ArrayList


        ' Existing groups are removed, then the items are sorted with the grouping comparer, so
        ' the group names fetched next come back in the new item order.
        SendMessage(Me.Handle, LVM_REMOVEALLGROUPS, 0, 0) 'remove the groups first.

        Me.ListViewItemSorter = New ExpListComparer(col, m_sortOrder, False, Me.isMyComputer)
        Me.Sort()

        ' GetItemGroups gives one group name per item, in item order, so entry i must belong to
        ' item i.
        itemGroups = col.GetItemGroups(Items)
        For Each s In itemGroups
            ' Distinct names get ids by first appearance. Names "A","B","A" give A=0 and B=1, so
            ' items 0 and 2 go to group 0 and item 1 goes to group 1.
            If groupNames.IndexOf(s) = -1 Then
                groupNames.Add(s)
            End If
        Next

        For i = 0 To groupNames.Count - 1
            SetGroup(CStr(groupNames(i)), i)
        Next

        For i = 0 To Items.Count - 1
            s = itemGroups(i)
            AddItemToGroup(i, groupNames.IndexOf(s))
        Next

        ' Group view is switched on only after every group exists and every item is assigned.
        SendMessage(Me.Handle, LVM_ENABLEGROUPVIEW, 1, 0)
        m_showInGroups.Checked = True

        If hadparent Then Me.Parent.Cursor = oldCursor
        EndUpdate()

    End Function

    ''' <summary>
    ''' Removes all groups, turns group view off and re-sorts with the plain comparer on the current
    ''' sort column, so items return to ordinary sort order.
    ''' </summary>
    Public Sub ClearGroups()

        SendMessage(Me.Handle, LVM_REMOVEALLGROUPS, 0, 0)
        SendMessage(Me.Handle, LVM_ENABLEGROUPVIEW, 0, 0)
        Me.ListViewItemSorter = New ExpListComparer(Columns(m_sortColumn), m_sortOrder, True, False)
        Me.Sort()
        m_showInGroups.Checked = False
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Inserts a group with header text and id groupIndex. A wParam of -1 appends it, so groups
    ''' appear in order of first appearance.
    ''' </summary>
    Private Function SetGroup(ByVal groupName As String, ByVal groupIndex As Integer) As Boolean

        Dim s As New LVGROUP
        s.mask = LVGF_HEADER Or LVGF_GROUPID Or LVGF_STATE
        s.pszHeader = groupName
        s.cchHeader = groupName.Length
        s.iGroupId = groupIndex
        s.stateMask = LVGS_NORMAL
        s.state = LVGS_NORMAL

        ' cbSize is set last, from the marshalled size of the filled structure.
        s.cbSize = Marshal.SizeOf(s)
        Return SendMessage(Me.Handle, LVM_INSERTGROUP, -1, s)

    End Function

    ''' <summary>
    ''' Moves item itemIndex into group groupIndex. With only LVIF_GROUPID in the mask, no other
    ''' item data changes.
    ''' </summary>
    Private Function AddItemToGroup(ByVal itemIndex As Integer, ByVal groupIndex As Integer) As Boolean

        Dim lvi As New LVITEM()
        lvi.mask = LVIF_GROUPID
        lvi.iItem = itemIndex
        lvi.iGroupId = groupIndex
        Return SendMessage(Me.Handle, LVM_SETITEM, 0, lvi)

    End Function

    ''' <summary>
    ''' Base processing runs first. For a reflected custom-draw notification, the result is then
    ''' overwritten with CDRF_DODEFAULT (0), so the control draws its items itself without further
    ''' per-item notifications.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        MyBase.WndProc(m)
        Select Case m.Msg
            Case OCM_NOTIFY
                Dim nm As NMHDR = CType(m.GetLParam(GetType(NMHDR)), NMHDR)
                Select Case (nm.code)
                    Case NM_CUSTOMDRAW
                        m.Result = New IntPtr(CDRF_DODEFAULT)
                End Select
        End Select

    End Sub

#End Region

End Class
