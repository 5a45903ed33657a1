''' <summary>
''' A folder in the ExpCombo, below the folder it belongs to.
''' </summary>
Public Class ExpComboItem
    Private m_shItem As CShItem
    Private m_parent As ExpComboItem

    ''' <param name="parent">the item of the folder above, Nothing for the combo's root</param>
    Public Sub New(ByVal item As CShItem, ByVal parent As ExpComboItem)
        m_shItem = item
        m_parent = parent
    End Sub

    Public ReadOnly Property ShItem() As CShItem
        Get
            Return m_shItem
        End Get
    End Property

    Public ReadOnly Property Parent() As ExpComboItem
        Get
            Return m_parent
        End Get
    End Property
End Class
