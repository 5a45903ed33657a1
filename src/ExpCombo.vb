Imports System.ComponentModel

''' <summary>
''' A combo box of folders: the root folder, its folders, and the levels below them that have been
''' opened, each drawn with its small icon and name, indented by its depth.
''' </summary>
Public Class ExpCombo
    Inherits ComboBox

    Private m_displayPath As Boolean
    Private m_showHiddenFolders As Boolean
    Private m_rootDirectory As ExpTree.StartDir = ExpTree.StartDir.Desktop
    Private m_startUpDirectory As ExpTree.StartDir = ExpTree.StartDir.Personal
    ''' <summary>
    ''' Set while AddItem puts the selection back on its item; no change is reported then.
    ''' </summary>
    Private m_quiet As Boolean

#Region "Properties"
    <Category("Options"), Description("Show the full path of the selected folder.")> _
    Public Property DisplayPath() As Boolean
        Get
            Return m_displayPath
        End Get
        Set(ByVal value As Boolean)
            m_displayPath = value
            Invalidate()
        End Set
    End Property

    <Category("Options"), Description("Add hidden folders to the combo.")> _
    Public Property ShowHiddenFolders() As Boolean
        Get
            Return m_showHiddenFolders
        End Get
        Set(ByVal value As Boolean)
            m_showHiddenFolders = value
        End Set
    End Property

    ''' <summary>
    ''' Setting it rebuilds the combo from that folder, even when it is set to the value it has.
    ''' </summary>
    <Category("Options"), Description("Root folder of the combo.")> _
    Public Property RootDirectory() As ExpTree.StartDir
        Get
            Return m_rootDirectory
        End Get
        Set(ByVal value As ExpTree.StartDir)
            m_rootDirectory = value
            BuildCombo(New CShItem(CType(value, ShellDll.CSIDL)), True)
        End Set
    End Property

    <Category("Options"), Description("Folder selected at start.")> _
    Public Property StartUpDirectory() As ExpTree.StartDir
        Get
            Return m_startUpDirectory
        End Get
        Set(ByVal value As ExpTree.StartDir)
            m_startUpDirectory = value
            SelectFolder(New CShItem(CType(value, ShellDll.CSIDL)))
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property SelectedFolder() As ExpComboItem
        Get
            Return SelectedItem
        End Get
    End Property

    <Browsable(False)> Public Shadows ReadOnly Property SelectedItem() As ExpComboItem
        Get
            Return CType(MyBase.SelectedItem, ExpComboItem)
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Fills the combo with the root folder and its folders, and selects the root.
    ''' </summary>
    Public Sub BuildCombo(ByVal root As CShItem, ByVal sort As Boolean)
        FillCombo(root, sort)
        SelectedIndex = 0
    End Sub

    Private Sub FillCombo(ByVal root As CShItem, ByVal sort As Boolean)
        BeginUpdate()
        Items.Clear()
        Dim rootItem As New ExpComboItem(root, Nothing)
        Items.Add(rootItem)
        For Each folder As CShItem In GetFolders(root, sort)
            Dim item As New ExpComboItem(folder, rootItem)
            Items.Add(item)
            ' A virtual folder such as My Computer shows its own folders, the disks, as well.
            If folder.Path.StartsWith("::") Then
                For Each disk As CShItem In GetFolders(folder, sort)
                    Items.Add(New ExpComboItem(disk, item))
                Next
            End If
        Next
        EndUpdate()
    End Sub

    Private Function GetFolders(ByVal folder As CShItem, ByVal sort As Boolean) As ArrayList
        Dim folders As New ArrayList
        For Each subFolder As CShItem In folder.GetDirectories(True)
            If m_showHiddenFolders Or Not subFolder.IsHidden Then folders.Add(subFolder)
        Next
        If sort Then folders.Sort()
        Return folders
    End Function

    ''' <summary>
    ''' Adds a folder: right under its parent when underParent is set, otherwise at the end.
    ''' </summary>
    Public Sub AddItem(ByVal item As ExpComboItem, ByVal underParent As Boolean)
        If underParent Then
            Dim selected As Object = MyBase.SelectedItem
            Items.Insert(Items.IndexOf(item.Parent) + 1, item)
            ' Mono keeps the selected index, not the selected item, when an item is put above it:
            ' the selection goes back to its item quietly, as the selected folder did not change.
            If Not IsNothing(selected) And MyBase.SelectedItem IsNot selected Then
                m_quiet = True
                SelectedIndex = Items.IndexOf(selected)
                m_quiet = False
            End If
        Else
            Items.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' Selects a folder, adding the levels down to it that the combo lacks. False when none of
    ''' the folders above it is in the combo.
    ''' </summary>
    Public Function SelectFolder(ByVal item As CShItem) As Boolean
        Dim missing As New ArrayList
        Dim folder As CShItem = item
        Dim index As Integer = IndexOfPath(folder.Path)
        Do While index < 0
            missing.Insert(0, folder)
            folder = folder.Parent
            If IsNothing(folder) Then Return False
            index = IndexOfPath(folder.Path)
        Loop

        Dim comboItem As ExpComboItem = CType(Items(index), ExpComboItem)
        For Each level As CShItem In missing
            comboItem = New ExpComboItem(level, comboItem)
            AddItem(comboItem, True)
        Next
        SelectedIndex = Items.IndexOf(comboItem)
        Return True
    End Function

    ''' <summary>
    ''' Selects a folder that is in the combo; False when it is not.
    ''' </summary>
    Public Function SelectFolder(ByVal path As String) As Boolean
        Dim index As Integer = IndexOfPath(path.Replace("/"c, "\"c))
        If index < 0 Then Return False
        SelectedIndex = index
        Return True
    End Function

    Private Function IndexOfPath(ByVal path As String) As Integer
        For i As Integer = 0 To Items.Count - 1
            If CType(Items(i), ExpComboItem).ShItem.Path = path Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Reads the folders again; the items and the selection stay.
    ''' </summary>
    Public Sub RefreshCombo()
        For Each item As ExpComboItem In Items
            item.ShItem.RefreshDirectories()
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' The combo is filled when its window is made, so that a Browser's handler hears the start
    ''' folder being selected.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        If Items.Count = 0 Then
            FillCombo(New CShItem(CType(m_rootDirectory, ShellDll.CSIDL)), True)
            If Not SelectFolder(New CShItem(CType(m_startUpDirectory, ShellDll.CSIDL))) Then SelectedIndex = 0
        End If
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        If Not m_quiet Then MyBase.OnSelectedIndexChanged(e)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index < 0 Then Return

        Dim item As ExpComboItem = CType(Items(e.Index), ExpComboItem)
        Dim text As String = item.ShItem.DisplayName
        Dim indent As Integer = 0
        If (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit Then
            ' The edit area shows the selected folder unindented, by its path if DisplayPath is set.
            If m_displayPath Then text = item.ShItem.Path
        Else
            Dim parent As ExpComboItem = item.Parent
            Do Until IsNothing(parent)
                indent += 10
                parent = parent.Parent
            Loop
        End If

        Dim icon As Icon = SystemImageListManager.GetIcon(item.ShItem.IconIndex, True)
        e.Graphics.DrawIcon(icon, e.Bounds.Left + indent + 2, e.Bounds.Top + (e.Bounds.Height - 16) \ 2)
        icon.Dispose()
        TextRenderer.DrawText(e.Graphics, text, e.Font, New Point(e.Bounds.Left + indent + 20, e.Bounds.Top + 2), e.ForeColor)
        e.DrawFocusRectangle()
    End Sub
#End Region

End Class
