Partial Class ExpList
    Inherits ListView

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (m_components Is Nothing) Then
                m_components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.m_components = New System.ComponentModel.Container
        Me.m_items = New ExpListItemCollection(Me)
        Me.m_columns = New ExpListColumnCollection(Me)
        Me.m_selectedItems = New SelectedExpListItemCollection(Me)
        ' Under Mono the typed collections keep lists of their own. Made the list view's own
        ' fields, what is added through them shows. Where the fields don't exist nothing changes.
        Dim fieldFlags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance
        Dim itemsField As System.Reflection.FieldInfo = GetType(ListView).GetField("items", fieldFlags)
        If Not IsNothing(itemsField) Then
            ' The list view hears of changes to its items (a cleared selection among them) through
            ' the Changed handler it gave its first collection.
            Dim changedField As System.Reflection.FieldInfo = GetType(ListView.ListViewItemCollection).GetField("Changed", fieldFlags)
            If Not IsNothing(changedField) Then changedField.SetValue(Me.m_items, changedField.GetValue(itemsField.GetValue(Me)))
            itemsField.SetValue(Me, Me.m_items)
        End If
        Dim columnsField As System.Reflection.FieldInfo = GetType(ListView).GetField("columns", fieldFlags)
        If Not IsNothing(columnsField) Then columnsField.SetValue(Me, Me.m_columns)
        Me.rm = New System.Resources.ResourceManager("ExplorerControls.ControlStrings", GetType(ExpList).Assembly)
        Me.m_filter = New String() {""}
        Me.m_sortColumn = -1
        Me.AllowDrop = True
        SetupImageList()
        ' SetupContextMenu also makes the default context menu the current one.
        SetupContextMenu()
        AddHandler Me.ItemActivate, AddressOf ExpList_ItemActivate
    End Sub

    Private m_components As System.ComponentModel.IContainer
    Friend WithEvents columnContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents sortMenu As System.Windows.Forms.MenuItem
    Friend WithEvents images As System.Windows.Forms.ImageList

End Class
