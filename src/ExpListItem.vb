''' <summary>
''' A list item that stands for one shell item, with a text under each column of the ExpList.
''' </summary>
Public Class ExpListItem
    Inherits ListViewItem

    Private m_shItem As CShItem
    Private m_state As ExpListItemState

#Region "Methods"
    Public Sub New(ByVal item As CShItem)
        MyBase.New(item.DisplayName)
        m_shItem = item
    End Sub

    ''' <summary>
    ''' Sets the text under each column, by the column's type. The first column's text is the
    ''' item's own text.
    ''' </summary>
    Public Sub SetItemText(ByVal columns As ExpListColumnCollection)
        While SubItems.Count < columns.Count
            SubItems.Add("")
        End While
        For i As Integer = 0 To columns.Count - 1
            SubItems(i).Text = GetText(columns(i).ColumnType)
        Next
    End Sub

    Private Function GetText(ByVal columnType As ExpListColumnType) As String
        Select Case columnType
            Case ExpListColumnType.Name
                Return m_shItem.DisplayName
            Case ExpListColumnType.Size
                ' Folders show no size; a disk shows its total size.
                If m_shItem.IsFolder And Not m_shItem.IsDisk Then Return ""
                Return FormatSize(m_shItem.Length)
            Case ExpListColumnType.Type
                Return m_shItem.TypeName
            Case ExpListColumnType.Modified
                Return FormatDate(m_shItem.LastWriteTime)
            Case ExpListColumnType.Created
                Return FormatDate(m_shItem.CreationTime)
            Case ExpListColumnType.Path
                Return m_shItem.Path
            Case ExpListColumnType.FreeSpace
                If m_shItem.IsDisk Then Return FormatSize(m_shItem.FreeSpace)
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Sizes are shown in whole kilobytes, rounded up, so a 1-byte file shows "1 KB".
    ''' </summary>
    Private Shared Function FormatSize(ByVal bytes As Long) As String
        Return Format(Math.Ceiling(bytes / 1024), "#,##0") & " KB"
    End Function

    Private Shared Function FormatDate(ByVal value As DateTime) As String
        ' Virtual folders have no date.
        If value = DateTime.MinValue Then Return ""
        Return value.ToString("g")
    End Function
#End Region

#Region "Properties"
    Public Property ShItem() As CShItem
        Get
            Return m_shItem
        End Get
        Set(ByVal value As CShItem)
            m_shItem = value
        End Set
    End Property

    ''' <summary>
    ''' The index of the item's icon in the system image lists.
    ''' </summary>
    Public ReadOnly Property IconIndex() As Integer
        Get
            Return m_shItem.IconIndex
        End Get
    End Property

    ''' <summary>
    ''' Cut draws the item dimmed, as Explorer draws cut and hidden items. The item must be in a
    ''' list.
    ''' </summary>
    Public Property State() As ExpListItemState
        Get
            Return m_state
        End Get
        Set(ByVal value As ExpListItemState)
            m_state = value
            Dim lvi As New ExpList.LVITEM
            lvi.stateMask = ExpList.LVIS_CUT
            If value = ExpListItemState.Cut Then lvi.state = ExpList.LVIS_CUT
            ExpList.SendMessage(ListView.Handle, ExpList.LVM_SETITEMSTATE, Index, lvi)
        End Set
    End Property
#End Region

End Class
