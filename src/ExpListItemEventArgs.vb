' Packages a list item for event handlers together with its shell item, its image index and the
' matching large and small icons. The constructor reads everything from the item once, and all
' properties are read-only afterwards.
Imports System.Drawing

''' <summary>
''' Event arguments for an item, enhanced with its shell icons.
''' </summary>
Public Class ExpListItemEventArgs
    Inherits EventArgs
    Private m_shItem As CShItem
    Private m_largeIcon As Icon
    Private m_smallIcon As Icon
    ''' <summary>
    ''' Holds the item's ImageIndex as it was at construction, so later changes to the item's index
    ''' are not reflected here.
    ''' </summary>
    Private m_shIconIndex As Integer
    Private m_item As ExpListItem

#Region "Properties"
    Public ReadOnly Property ShItem() As CShItem
        Get
            Return m_shItem
        End Get
    End Property

    Public ReadOnly Property LargeIcon() As Icon
        Get
            Return m_largeIcon
        End Get
    End Property

    Public ReadOnly Property SmallIcon() As Icon
        Get
            Return m_smallIcon
        End Get
    End Property

    Public ReadOnly Property ShIconIndex() As Integer
        Get
            Return m_shIconIndex
        End Get
    End Property

    Public ReadOnly Property Item() As ExpListItem
        Get
            Return m_item
        End Get
    End Property

#End Region

#Region "Methods"
    Public Sub New(ByVal item As ExpListItem)
        m_item = item
        m_shItem = item.ShItem
        m_shIconIndex = item.ImageIndex
        ' Both icons come from the same image index; only the flag passed differs between the
        ' large and the small icon.
        m_largeIcon = SystemImageListManager.GetIcon(item.ImageIndex, False)
        m_smallIcon = SystemImageListManager.GetIcon(item.ImageIndex, True)
    End Sub

#End Region


End Class
