Imports System.Windows.Forms

''' <summary>
''' EventArgs class carrying the requested sort order and column
''' </summary>
Public Class ExpListSortEventArgs
    Inherits EventArgs
#Region "Methods"
    ''' <summary>
    ''' create new instance of ExpListSortEventArgs
    ''' </summary>
    ''' <param name="sortOrder">requested sort order</param>
    ''' <param name="column">requested column to sort by</param>
    Public Sub New(ByVal sortOrder As SortOrder, ByVal column As ExpListColumn)
        ' The values are fixed here and exposed read-only, so handlers cannot alter the request.
        ' Column is not checked and may be Nothing.
        m_sortOrder = sortOrder
        m_column = column
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Get the Column by which the list is to be sorted
    ''' </summary>
    Public ReadOnly Property Column() As ExpListColumn
        Get
            Return m_column
        End Get
    End Property

    ''' <summary>
    ''' Get the SortOrder the list should be sorted by
    ''' </summary>
    Public ReadOnly Property SortOrder() As SortOrder
        Get
            Return m_sortOrder
        End Get
    End Property

#End Region

#Region "Members"
    Private m_column As ExpListColumn
    Private m_sortOrder As SortOrder
#End Region

End Class
