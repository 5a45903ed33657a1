''' <summary>
''' Orders ExpListItems by the value of one column: names, types and paths as text, sizes and free
''' space as numbers, dates as dates. Items of equal value stand in name order.
''' </summary>
Public Class ExpListComparer
    Implements IComparer

    Private m_columnType As ExpListColumnType
    Private m_order As SortOrder
    Private m_foldersFirst As Boolean
    Private m_isMyComputer As Boolean

#Region "Methods"
    ''' <param name="column">the column to sort by</param>
    ''' <param name="order">Descending reverses the order</param>
    ''' <param name="foldersFirst">True for a plain sort, in which folders stand above files; False
    ''' for grouping, which orders by the column's value alone</param>
    ''' <param name="isMyComputer">True when the items are My Computer's disks, which are all
    ''' folders, so no folder is put above another</param>
    Public Sub New(ByVal column As ExpListColumn, ByVal order As SortOrder, ByVal foldersFirst As Boolean, ByVal isMyComputer As Boolean)
        m_columnType = column.ColumnType
        m_order = order
        m_foldersFirst = foldersFirst
        m_isMyComputer = isMyComputer
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim a As CShItem = CType(x, ExpListItem).ShItem
        Dim b As CShItem = CType(y, ExpListItem).ShItem

        If m_foldersFirst And Not m_isMyComputer And a.IsFolder <> b.IsFolder Then
            ' Folders stand above files in either order.
            If a.IsFolder Then Return -1
            Return 1
        End If

        Dim result As Integer
        Select Case m_columnType
            Case ExpListColumnType.Size
                result = SizeOf(a).CompareTo(SizeOf(b))
            Case ExpListColumnType.FreeSpace
                result = a.FreeSpace.CompareTo(b.FreeSpace)
            Case ExpListColumnType.Modified
                result = a.LastWriteTime.CompareTo(b.LastWriteTime)
            Case ExpListColumnType.Created
                result = a.CreationTime.CompareTo(b.CreationTime)
            Case ExpListColumnType.Type
                result = String.Compare(a.TypeName, b.TypeName, True)
            Case ExpListColumnType.Path
                result = String.Compare(a.Path, b.Path, True)
        End Select
        If result = 0 Then result = String.Compare(a.DisplayName, b.DisplayName, True)

        If m_order = SortOrder.Descending Then Return -result
        Return result
    End Function

    ''' <summary>
    ''' Folders, which have no size, come before the smallest file.
    ''' </summary>
    Private Shared Function SizeOf(ByVal item As CShItem) As Long
        If item.IsFolder And Not item.IsDisk Then Return -1
        Return item.Length
    End Function
#End Region

End Class
