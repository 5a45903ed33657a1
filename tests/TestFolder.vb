''' <summary>
''' A folder made for a test under the temp folder: subfolders alpha and beta (beta holds c.txt),
''' a.txt (small, today), b.bin (5000 bytes, 2020), d.txt (200000 bytes, 2024) and the hidden
''' .hidden. Disposing deletes it.
''' </summary>
Public Class TestFolder
    Implements IDisposable

    Public ReadOnly Root As String

    Public Sub New()
        Root = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "expctl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(System.IO.Path.Combine(Root, "alpha"))
        Directory.CreateDirectory(System.IO.Path.Combine(Root, "beta"))
        File.WriteAllText(System.IO.Path.Combine(Root, "beta", "c.txt"), "c")
        File.WriteAllText(System.IO.Path.Combine(Root, "a.txt"), "a")
        File.WriteAllBytes(System.IO.Path.Combine(Root, "b.bin"), New Byte(4999) {})
        File.SetLastWriteTime(System.IO.Path.Combine(Root, "b.bin"), New DateTime(2020, 1, 1))
        File.WriteAllBytes(System.IO.Path.Combine(Root, "d.txt"), New Byte(199999) {})
        File.SetLastWriteTime(System.IO.Path.Combine(Root, "d.txt"), New DateTime(2024, 6, 1))
        File.WriteAllText(System.IO.Path.Combine(Root, ".hidden"), "h")
    End Sub

    Public Function PathOf(ByVal name As String) As String
        Return System.IO.Path.Combine(Root, name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub
End Class
