Imports System.Windows.Forms
''' <summary>
''' Encapsulates the functionality of the ListViewItem.ListViewItemCollection and enforces
''' the use of hte ExpList typed item
''' </summary>
Public Class ExpListItemCollection
    Inherits ListView.ListViewItemCollection

#Region "Methods"
    Public Sub New(ByVal owner As ListView)
        MyBase.New(owner)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Accesses an item by its display index
    ''' </summary>
    Default Public Shadows Property Item(ByVal displayIndex As Integer) As ExpListItem
        Get
            ' CType throws InvalidCastException if the stored item is not an ExpListItem.
            Return CType(MyBase.Item(displayIndex), ExpListItem)
        End Get
        Set(ByVal value As ExpListItem)
            MyBase.Item(displayIndex) = value
        End Set
    End Property
#End Region
End Class

''' <summary>
''' Encapsulates the functionality of the ListView.SelectedListViewItemCollection and enforces
''' the use of hte ExpList typed item
''' </summary>
Public Class SelectedExpListItemCollection
    Inherits ListView.SelectedListViewItemCollection

#Region "Methods"
    Public Sub New(ByVal owner As ListView)
        MyBase.New(owner)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Accesses an item by its display index.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal displayIndex As Integer) As ExpListItem
        Get
            ' CType throws InvalidCastException if a selected item is not an ExpListItem.
            Return CType(MyBase.Item(displayIndex), ExpListItem)
        End Get
    End Property
#End Region
End Class

''' <summary>
''' Encapsulates the functionality of the ListView.ColumnHeaderCollection and enforces
''' the use of hte ExpList typed column
''' </summary>
Public Class ExpListColumnCollection
    Inherits ListView.ColumnHeaderCollection
    Private m_owner As ExpList

#Region "Methods"
    Public Sub New(ByVal owner As ExpList)
        MyBase.New(owner)
        m_owner = owner
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Accesses a column by its index
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As ExpListColumn
        Get
            ' CType throws InvalidCastException if the column is not an ExpListColumn.
            Return CType(MyBase.Item(index), ExpListColumn)
        End Get
    End Property


    ''' <summary>
    ''' Adds a colum to the list of columns.
    ''' </summary>
    ''' <returns>allways 0</returns>
    ''' <remarks>We mustn't return the index of the added column since it might be changing the collection.
    ''' A ColumnIndexChanged event would have to be implemented or the index looked up before adding/inserting etc.</remarks>
    Public Shadows Function Add(ByVal column As ExpListColumn) As Integer
        ' The base Add must come first so column.Index is set. The sort menu entry is then
        ' inserted at the same position as the column, which keeps the two lists in the same
        ' order.
        MyBase.Add(column)
        m_owner.sortMenu.MenuItems.Add(column.Index, column.SortMenuItem)
        ' A checked context menu entry marks the column as shown.
        column.ContextMenuItem.Checked = True
        Return 0
    End Function

    ''' <summary>
    ''' Remove a colum from the list of columns.
    ''' </summary>
    Public Overloads Sub Remove(ByVal column As ExpListColumn)
        m_owner.sortMenu.MenuItems.Remove(column.SortMenuItem)
        column.ContextMenuItem.Checked = False
        MyBase.Remove(column)
    End Sub

    ''' <summary>
    ''' Remove a colum from the list of columns.
    ''' </summary>
    ''' <param name="index"></param>
    Public Overrides Sub RemoveAt(ByVal index As Integer)
        ' The column is fetched before the base removal so its menu items can still be reached
        ' through it.
        Dim column As ExpListColumn = Item(index)
        m_owner.sortMenu.MenuItems.Remove(column.SortMenuItem)
        column.ContextMenuItem.Checked = False
        MyBase.RemoveAt(index)
    End Sub

    Public Overrides Sub Clear()
        Dim column As ExpListColumn
        Dim item As ExpListItem
        For Each column In Me
            For Each item In m_owner.Items
                ' This blanks the sub-item at this column's position in every list item.
                item.SubItems(Me.IndexOf(column)).Text = ""
            Next
            m_owner.sortMenu.MenuItems.Remove(column.SortMenuItem)
            column.ContextMenuItem.Checked = False
        Next
        ' The base collection is cleared after the loop, because clearing it inside the For Each
        ' would change the collection being enumerated.
        MyBase.Clear()
    End Sub
#End Region
End Class
