' Stand-in for the Windows shell: a managed replacement for Windows' system image list. Shell items
' (CShItem, backed by the real file system through System.IO) use index 0 for folders and 1 for
' files; the images are blank placeholders.

''' <summary>
''' Small (16x16) and large (32x32) image lists shared by all list views
''' </summary>
Public Class SystemImageListManager

#Region "Methods"
    ''' <summary>
    ''' the icon of image index (0 folder, 1 file) from the small or the large list
    ''' </summary>
    Public Shared Function GetIcon(ByVal index As Integer, ByVal small As Boolean) As Icon
        Dim list As ImageList = m_largeList
        If small Then list = m_smallList
        Dim image As Bitmap = DirectCast(list.Images(index), Bitmap)
        Return Icon.FromHandle(image.GetHicon())
    End Function

    ''' <summary>
    ''' assign the large list to LargeImageList or the small one to SmallImageList;
    ''' unless forceLoad, only when that property is still Nothing
    ''' </summary>
    Public Shared Sub SetListViewImageList(ByVal listView As ListView, ByVal large As Boolean, ByVal forceLoad As Boolean)
        If large Then
            If forceLoad OrElse listView.LargeImageList Is Nothing Then listView.LargeImageList = m_largeList
        Else
            If forceLoad OrElse listView.SmallImageList Is Nothing Then listView.SmallImageList = m_smallList
        End If
    End Sub

    Private Shared Function MakeList(ByVal size As Integer) As ImageList
        Dim list As New ImageList()
        list.ColorDepth = ColorDepth.Depth32Bit
        list.ImageSize = New Size(size, size)
        list.Images.Add(New Bitmap(size, size))  ' 0: folder
        list.Images.Add(New Bitmap(size, size))  ' 1: file
        Return list
    End Function
#End Region

#Region "Members"
    Private Shared m_smallList As ImageList = MakeList(16)
    Private Shared m_largeList As ImageList = MakeList(32)
#End Region

End Class
