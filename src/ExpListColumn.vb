''' <summary>
''' A column of an ExpList, of one ExpListColumnType, with an entry in the owner's Sort By menu that
''' sorts by it and one in its column header menu that shows or hides it.
''' </summary>
Public Class ExpListColumn
    Inherits ColumnHeader

    Private m_owner As ExpList
    Private m_columnType As ExpListColumnType
    Private m_startUpIndex As Integer
    Private WithEvents m_sortMenuItem As New MenuItem
    Private WithEvents m_contextMenuItem As New MenuItem
    Private rm As New Resources.ResourceManager("ExplorerControls.ControlStrings", GetType(ExpListColumn).Assembly)

#Region "Methods"
    ''' <param name="index">the column's place in the owner's StartUpColumns, -1 when it is not
    ''' shown</param>
    Public Sub New(ByVal owner As ExpList, ByVal type As ExpListColumnType, ByVal index As Integer)
        m_owner = owner
        m_columnType = type
        m_startUpIndex = index
        m_sortMenuItem.RadioCheck = True
        SetupMenuItems()
        If index < 0 Then Return

        ' Columns stand in StartUpColumns order, so those with a later place move behind this one.
        Dim later As New ArrayList
        For Each column As ExpListColumn In owner.Columns
            If column.m_startUpIndex > index Then later.Add(column)
        Next
        For Each column As ExpListColumn In later
            owner.Columns.Remove(column)
        Next
        owner.Columns.Add(Me)
        For Each column As ExpListColumn In later
            owner.Columns.Add(column)
        Next
        SetItemTexts()
    End Sub

    ''' <summary>
    ''' Takes the texts of the current UI culture and puts the column's entry into the owner's
    ''' column header menu.
    ''' </summary>
    Friend Sub SetupMenuItems()
        Text = rm.GetString(m_columnType.ToString)
        m_sortMenuItem.Text = Text
        m_contextMenuItem.Text = Text
        m_owner.columnContextMenu.MenuItems.Add(m_contextMenuItem)
    End Sub

    Private Sub SetItemTexts()
        For Each item As ExpListItem In m_owner.Items
            item.SetItemText(m_owner.Columns)
        Next
    End Sub

    ''' <summary>
    ''' Sorts by this column, ascending, or descending when it is already sorted ascending by it.
    ''' </summary>
    Private Sub m_sortMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_sortMenuItem.Click
        Dim order As SortOrder = SortOrder.Ascending
        If m_owner.SortColumn = Index And m_owner.SortOrder = SortOrder.Ascending Then
            order = SortOrder.Descending
        End If
        m_owner.SortByColumn(Index, order)
    End Sub

    ''' <summary>
    ''' Hides the column when it is shown; otherwise shows it again, as the last column.
    ''' </summary>
    Private Sub m_contextMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_contextMenuItem.Click
        If m_contextMenuItem.Checked Then
            m_owner.Columns.Remove(Me)
        Else
            m_owner.Columns.Add(Me)
        End If
        SetItemTexts()
    End Sub

    ''' <summary>
    ''' One group name for each item, in the order of the items: the first letter of the name, the
    ''' size class, the type, the age, the parent folder, or the free-space class.
    ''' </summary>
    Public Function GetItemGroups(ByVal items As ExpListItemCollection) As ArrayList
        Dim groups As New ArrayList
        For Each item As ExpListItem In items
            Dim shItem As CShItem = item.ShItem
            Select Case m_columnType
                Case ExpListColumnType.Name
                    groups.Add(shItem.DisplayName.Substring(0, 1).ToUpper)
                Case ExpListColumnType.Size
                    If shItem.IsFolder And Not shItem.IsDisk Then
                        groups.Add(rm.GetString("Folders"))
                    Else
                        groups.Add(SizeGroup(shItem.Length))
                    End If
                Case ExpListColumnType.Type
                    groups.Add(shItem.TypeName)
                Case ExpListColumnType.Modified
                    groups.Add(DateGroup(shItem.LastWriteTime))
                Case ExpListColumnType.Created
                    groups.Add(DateGroup(shItem.CreationTime))
                Case ExpListColumnType.Path
                    If IsNothing(shItem.Parent) Then
                        groups.Add("")
                    Else
                        groups.Add(shItem.Parent.Path)
                    End If
                Case ExpListColumnType.FreeSpace
                    If shItem.IsDisk Then
                        groups.Add(SizeGroup(shItem.FreeSpace))
                    Else
                        groups.Add("")
                    End If
            End Select
        Next
        Return groups
    End Function

    Private Function SizeGroup(ByVal bytes As Long) As String
        Const KB As Long = 1024
        If bytes < 10 * KB Then Return rm.GetString("SizeTiny")
        If bytes < 100 * KB Then Return rm.GetString("SizeSmall")
        If bytes < KB * KB Then Return rm.GetString("SizeMedium")
        If bytes < 16 * KB * KB Then Return rm.GetString("SizeLarge")
        If bytes < 128 * KB * KB Then Return rm.GetString("SizeHuge")
        Return rm.GetString("SizeGigantic")
    End Function

    Private Function DateGroup(ByVal value As DateTime) As String
        Dim days As Integer = (DateTime.Today - value.Date).Days
        If days <= 0 Then Return rm.GetString("DateToday")
        If days = 1 Then Return rm.GetString("DateYesterday")
        If days < 7 Then Return rm.GetString("DateLastWeek")
        If days < 31 Then Return rm.GetString("DateLastMonth")
        Return rm.GetString("DateOlder")
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property ColumnType() As ExpListColumnType
        Get
            Return m_columnType
        End Get
    End Property

    Public ReadOnly Property SortMenuItem() As MenuItem
        Get
            Return m_sortMenuItem
        End Get
    End Property

    Public ReadOnly Property ContextMenuItem() As MenuItem
        Get
            Return m_contextMenuItem
        End Get
    End Property
#End Region

End Class
