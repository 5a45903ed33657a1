''' <summary>
''' Event argument class for Items Added event
''' </summary>
''' <remarks>For internal use by the ExpList control only</remarks>
Public Class ExpListItemsAddedEventArgs
    Inherits EventArgs

#Region "Methods"
    ''' <summary>
    ''' Create new instance of ExpListItemsAddedEventArgs
    ''' </summary>
    ''' <param name="items">the items added</param>
    Public Sub New(ByVal items As ArrayList)
        ' This keeps the caller's ArrayList reference, not a copy. Later changes to that list are
        ' visible through Items, and Nothing passes straight through.
        m_items = items
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Get the list of items added
    ''' </summary>
    Public ReadOnly Property Items() As ArrayList
        Get
            Return m_items
        End Get
    End Property
#End Region

#Region "Members"
    Private m_items As ArrayList
#End Region

End Class
