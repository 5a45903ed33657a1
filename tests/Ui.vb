Imports System.Reflection

''' <summary>
''' Raises what a user's mouse or keys raise: the controls' protected On... methods.
''' </summary>
Public Module Ui
    Public Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        Dim t As Type = target.GetType()
        Dim m As MethodInfo = Nothing
        Do While IsNothing(m)
            m = t.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            t = t.BaseType
        Loop
        m.Invoke(target, New Object() {e})
    End Sub

    ' The entry of a menu with the text shown (without its "&").
    Public Function Entry(ByVal menu As Menu, ByVal text As String) As MenuItem
        For Each item As MenuItem In menu.MenuItems
            If item.Text.Replace("&", "") = text Then Return item
        Next
        Throw New Exception("no menu entry " & text)
    End Function

    ''' <summary>
    ''' The texts of a list's items, in order, joined by ",".
    ''' </summary>
    Public Function Names(ByVal list As ExpList) As String
        Dim text As New List(Of String)
        For Each item As ExpListItem In list.Items
            text.Add(item.Text)
        Next
        Return String.Join(",", text)
    End Function

    Public Sub SelectOnly(ByVal list As ExpList, ParamArray names() As String)
        For Each item As ExpListItem In list.Items
            item.Selected = Array.IndexOf(names, item.Text) > -1
        Next
    End Sub

    ''' <summary>
    ''' Activates the item of that name alone, as a double click does.
    ''' </summary>
    Public Sub Activate(ByVal list As ExpList, ByVal name As String)
        SelectOnly(list, name)
        Raise(list, "OnItemActivate", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A shown Browser in a form, on the folder given.
    ''' </summary>
    Public Function ShowBrowser(ByVal form As Form, ByVal folder As String) As Browser
        Dim b As New Browser
        b.Dock = DockStyle.Fill
        form.Controls.Add(b)
        form.Show()
        Assert.True(b.SelectFolder(New CShItem(folder)))
        Return b
    End Function
End Module
