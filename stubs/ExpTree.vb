' Stand-in for the Windows shell: a tree of folders. Its items are CShItems, backed by the real
' file system through System.IO, under the desktop root and My Computer.
Imports System

''' <summary>
''' Tree of folders, starting at the desktop; child folders are loaded when a node is expanded
''' </summary>
Public Class ExpTree
    Inherits UserControl

    ''' <summary>
    ''' Start folders, as CSIDL numbers
    ''' </summary>
    Public Enum StartDir
        Desktop = 0
        Personal = 5
        MyComputer = &H11
    End Enum

    ''' <summary>
    ''' Raised after a node is selected, with the item's Path and the item
    ''' </summary>
    Public Event ExpTreeNodeSelected(ByVal path As String, ByVal item As CShItem)

#Region "Methods"
    Public Sub New()
        m_tree = New TreeView()
        m_tree.Dock = DockStyle.Fill
        m_tree.HideSelection = False
        Me.Controls.Add(m_tree)
        BuildTree(CShItem.GetDeskTop())
    End Sub

    ''' <summary>
    ''' expand the tree down to item's node and select it; False if it can't be found
    ''' </summary>
    Public Function ExpandANode(ByVal item As CShItem) As Boolean
        If item Is Nothing OrElse m_tree.Nodes.Count = 0 Then Return False
        Dim root As TreeNode = m_tree.Nodes(0)
        Dim rootPath As String = DirectCast(root.Tag, CShItem).Path
        ' the chain of items from item up to the tree's root
        Dim chain As New ArrayList
        Dim current As CShItem = item
        While current IsNot Nothing AndAlso current.Path <> rootPath
            chain.Insert(0, current)
            current = current.Parent
        End While
        If current Is Nothing Then Return False

        Dim node As TreeNode = root
        For Each link As CShItem In chain
            LoadChildren(node)
            node.Expand()
            Dim found As TreeNode = Nothing
            For Each child As TreeNode In node.Nodes
                If DirectCast(child.Tag, CShItem).Path = link.Path Then
                    found = child
                    Exit For
                End If
            Next
            If found Is Nothing Then Return False
            node = found
        Next

        If m_tree.SelectedNode Is node Then
            RaiseEvent ExpTreeNodeSelected(DirectCast(node.Tag, CShItem).Path, DirectCast(node.Tag, CShItem))
        Else
            m_tree.SelectedNode = node
        End If
        Return True
    End Function

    ''' <summary>
    ''' rebuild the tree from root (or the current root) and select the previous folder again
    ''' </summary>
    Public Sub RefreshTree(Optional ByVal root As CShItem = Nothing)
        Dim selected As CShItem = SelectedItem
        If root Is Nothing AndAlso m_tree.Nodes.Count > 0 Then root = DirectCast(m_tree.Nodes(0).Tag, CShItem)
        If root Is Nothing Then root = CShItem.GetDeskTop()
        BuildTree(New CShItem(root.Path))
        If selected IsNot Nothing Then ExpandANode(selected)
    End Sub

    Private Sub BuildTree(ByVal root As CShItem)
        m_tree.Nodes.Clear()
        Dim node As TreeNode = MakeNode(root)
        m_tree.Nodes.Add(node)
        LoadChildren(node)
        node.Expand()
        m_tree.SelectedNode = Nothing
    End Sub

    Private Function MakeNode(ByVal item As CShItem) As TreeNode
        Dim node As New TreeNode(item.DisplayName)
        node.Tag = item
        node.Nodes.Add(New TreeNode())  ' dummy child until expanded
        Return node
    End Function

    ''' <summary>
    ''' replace the dummy child of node with its folders
    ''' </summary>
    Private Sub LoadChildren(ByVal node As TreeNode)
        If node.Nodes.Count <> 1 OrElse node.Nodes(0).Tag IsNot Nothing Then Return
        node.Nodes.Clear()
        For Each folder As CShItem In DirectCast(node.Tag, CShItem).GetDirectories(True)
            node.Nodes.Add(MakeNode(folder))
        Next
    End Sub

    Private Sub m_tree_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles m_tree.BeforeExpand
        LoadChildren(e.Node)
    End Sub

    Private Sub m_tree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles m_tree.AfterSelect
        If e.Node Is Nothing OrElse e.Node.Tag Is Nothing Then Return
        Dim item As CShItem = DirectCast(e.Node.Tag, CShItem)
        RaiseEvent ExpTreeNodeSelected(item.Path, item)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' the selected node's item, or Nothing
    ''' </summary>
    Public ReadOnly Property SelectedItem() As CShItem
        Get
            If m_tree.SelectedNode Is Nothing Then Return Nothing
            Return DirectCast(m_tree.SelectedNode.Tag, CShItem)
        End Get
    End Property
#End Region

#Region "Members"
    Private WithEvents m_tree As TreeView
#End Region

End Class
