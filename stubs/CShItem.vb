' Stand-in for the Windows shell: one shell item (folder or file), backed by the real file system
' through System.IO. Paths are shown with "\" (e.g. \home\u\a.txt) and kept internally with "/".
' Two virtual folders stand in for the shell's: the desktop root and My Computer, whose only
' folder is the file-system root "/".
Imports System
Imports System.Collections
Imports System.IO

''' <summary>
''' One shell item: a folder or a file of the file system, or one of the two virtual folders
''' </summary>
Public Class CShItem
    Implements IComparable

#Region "Methods"
    ''' <summary>
    ''' create a CShItem from a path written with "/" or "\", or "::Desktop" / "::MyComputer"
    ''' </summary>
    Public Sub New(ByVal path As String)
        If String.Equals(path, DesktopPath, StringComparison.OrdinalIgnoreCase) Then
            m_path = DesktopPath
            m_displayName = "Desktop"
            m_isVirtual = True
        ElseIf String.Equals(path, MyComputerPath, StringComparison.OrdinalIgnoreCase) Then
            m_path = MyComputerPath
            m_displayName = "My Computer"
            m_isVirtual = True
        Else
            m_path = path.Replace("\"c, "/"c)
            If m_path.Length > 1 Then m_path = m_path.TrimEnd("/"c)
            If m_path.Length = 0 Then m_path = "/"
            If m_path = "/" Then
                m_displayName = "/"
            Else
                m_displayName = IO.Path.GetFileName(m_path)
            End If
        End If
        m_isFolder = m_isVirtual OrElse Directory.Exists(m_path)
        ' a file keeps the size and dates read now, as a shell item does; a new item reads them again
        If Not m_isFolder Then m_file = New FileInfo(m_path) : m_file.Refresh()
    End Sub

    ''' <summary>
    ''' create a CShItem for a special folder: DESKTOP, DRIVES (My Computer) or PERSONAL (home)
    ''' </summary>
    Public Sub New(ByVal csidl As ShellDll.CSIDL)
        Me.New(PathOf(csidl))
    End Sub

    Private Shared Function PathOf(ByVal csidl As ShellDll.CSIDL) As String
        Select Case csidl
            Case ShellDll.CSIDL.DESKTOP
                Return DesktopPath
            Case ShellDll.CSIDL.DRIVES
                Return MyComputerPath
            Case ShellDll.CSIDL.PERSONAL
                Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Case Else
                Throw New ArgumentException("Unsupported CSIDL: " & csidl.ToString(), "csidl")
        End Select
    End Function

    ''' <summary>
    ''' the desktop root
    ''' </summary>
    Public Shared Function GetDeskTop() As CShItem
        Return New CShItem(DesktopPath)
    End Function

    ''' <summary>
    ''' the name with its extension
    ''' </summary>
    Public Function GetFileName() As String
        Return m_displayName
    End Function

    ''' <summary>
    ''' the sub-folders; refresh=False reuses the cached list if there is one
    ''' </summary>
    Public Function GetDirectories(ByVal refresh As Boolean) As ArrayList
        If refresh OrElse m_directories Is Nothing Then
            Dim list As New ArrayList
            If m_path = DesktopPath Then
                list.Add(New CShItem(MyComputerPath))
                list.Add(New CShItem(ShellDll.CSIDL.PERSONAL))
            ElseIf m_path = MyComputerPath Then
                list.Add(New CShItem("/"))
            ElseIf m_isFolder Then
                list = ReadItems(AddressOf Directory.GetDirectories)
            End If
            m_directories = list
        End If
        Return m_directories
    End Function

    ''' <summary>
    ''' the files of this folder, read fresh each call
    ''' </summary>
    Public Function GetFiles() As ArrayList
        If m_isFolder AndAlso Not m_isVirtual Then Return ReadItems(AddressOf Directory.GetFiles)
        Return New ArrayList
    End Function

    ''' <summary>
    ''' the entries that read lists for this folder, as sorted CShItems; none if it can't be read
    ''' </summary>
    Private Function ReadItems(ByVal read As Func(Of String, String())) As ArrayList
        Dim list As New ArrayList
        Try
            For Each entry As String In read(m_path)
                list.Add(New CShItem(entry))
            Next
        Catch ex As UnauthorizedAccessException
            list.Clear()
        Catch ex As IOException
            list.Clear()
        End Try
        list.Sort()
        Return list
    End Function

    ''' <summary>
    ''' the sub-folders (re-read) followed by the files
    ''' </summary>
    Public Function GetItems() As ArrayList
        Dim list As New ArrayList(GetDirectories(True))
        list.AddRange(GetFiles())
        Return list
    End Function

    ''' <summary>
    ''' drop the cached folder list, so the next GetDirectories re-reads it
    ''' </summary>
    Public Sub RefreshDirectories()
        m_directories = Nothing
    End Sub

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return String.Compare(m_displayName, DirectCast(obj, CShItem).DisplayName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Overrides Function ToString() As String
        Return m_displayName
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' the path written with "\" (or "::Desktop" / "::MyComputer")
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            If m_isVirtual Then Return m_path
            Return m_path.Replace("/"c, "\"c)
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return m_displayName
        End Get
    End Property

    Public ReadOnly Property IsFolder() As Boolean
        Get
            Return m_isFolder
        End Get
    End Property

    Public ReadOnly Property IsHidden() As Boolean
        Get
            If m_isVirtual Then Return False
            Try
                Return (File.GetAttributes(m_path) And FileAttributes.Hidden) = FileAttributes.Hidden
            Catch ex As IOException
                Return False
            Catch ex As UnauthorizedAccessException
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property IsLink() As Boolean
        Get
            Return Not m_isFolder AndAlso m_path.EndsWith(".lnk", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property IsFileSystem() As Boolean
        Get
            Return Not m_isVirtual
        End Get
    End Property

    ''' <summary>
    ''' True for the file-system root "/", My Computer's only folder
    ''' </summary>
    Public ReadOnly Property IsDisk() As Boolean
        Get
            Return m_path = "/"
        End Get
    End Property

    ''' <summary>
    ''' the parent folder: "/" has My Computer, My Computer has the desktop, the desktop Nothing
    ''' </summary>
    Public ReadOnly Property Parent() As CShItem
        Get
            If m_path = DesktopPath Then Return Nothing
            If m_path = MyComputerPath Then Return New CShItem(DesktopPath)
            If m_path = "/" Then Return New CShItem(MyComputerPath)
            Dim dir As String = IO.Path.GetDirectoryName(m_path)
            If String.IsNullOrEmpty(dir) Then dir = "/"
            Return New CShItem(dir)
        End Get
    End Property

    ''' <summary>
    ''' index into SystemImageListManager's lists: 0 folder, 1 file
    ''' </summary>
    Public ReadOnly Property IconIndex() As Integer
        Get
            If m_isFolder Then Return 0
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' file size in bytes, as read when the item was made; a disk's total size; 0 for other folders
    ''' </summary>
    Public ReadOnly Property Length() As Long
        Get
            If IsDisk Then Return New DriveInfo(m_path).TotalSize
            If m_isFolder Then Return 0
            Return m_file.Length
        End Get
    End Property

    ''' <summary>
    ''' a disk's available free space; 0 for everything else
    ''' </summary>
    Public ReadOnly Property FreeSpace() As Long
        Get
            If IsDisk Then Return New DriveInfo(m_path).AvailableFreeSpace
            Return 0
        End Get
    End Property

    Public ReadOnly Property TypeName() As String
        Get
            If m_isVirtual Then Return "System Folder"
            If IsDisk Then Return "Local Disk"
            If m_isFolder Then Return "File Folder"
            Dim ext As String = IO.Path.GetExtension(m_path)
            If ext.Length > 1 Then Return ext.Substring(1).ToUpper() & " File"
            Return "File"
        End Get
    End Property

    Public ReadOnly Property LastWriteTime() As DateTime
        Get
            If m_isVirtual Then Return DateTime.MinValue
            If m_isFolder Then Return Directory.GetLastWriteTime(m_path)
            Return m_file.LastWriteTime
        End Get
    End Property

    Public ReadOnly Property CreationTime() As DateTime
        Get
            If m_isVirtual Then Return DateTime.MinValue
            If m_isFolder Then Return Directory.GetCreationTime(m_path)
            Return m_file.CreationTime
        End Get
    End Property
#End Region

#Region "Members"
    Private Const DesktopPath As String = "::Desktop"
    Private Const MyComputerPath As String = "::MyComputer"

    Private m_path As String
    Private m_displayName As String
    Private m_isVirtual As Boolean
    Private m_isFolder As Boolean
    Private m_file As FileInfo
    Private m_directories As ArrayList
#End Region

End Class
