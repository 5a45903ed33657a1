' Stand-in for the Windows shell: the few shell declarations the controls use. Items themselves are
' backed by the real file system through System.IO (see CShItem); the COM declarations below are
' only meaningful on Windows, because COM activation aborts Mono.
Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Shell constants, structures and COM interfaces used by the controls
''' </summary>
Public Class ShellDll

    ''' <summary>
    ''' Special folders the controls ask for
    ''' </summary>
    Public Enum CSIDL
        DESKTOP = 0
        PERSONAL = 5
        DRIVES = &H11
    End Enum

    ''' <summary>
    ''' Flags for IShellLink.GetPath
    ''' </summary>
    Public Enum SLGP
        SHORTPATH = 1
        UNCPRIORITY = 2
        RAWPATH = 4
    End Enum

    Public Shared ReadOnly CLSID_ShellLink As New Guid("00021401-0000-0000-C000-000000000046")

    ''' <summary>
    ''' Always True, so group view is offered (the list view messages are no-ops under Mono)
    ''' </summary>
    Public Shared Function IsXpOrAbove() As Boolean
        Return True
    End Function

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure WIN32_FIND_DATA
        Public dwFileAttributes As Integer
        Public ftCreationTime As ComTypes.FILETIME
        Public ftLastAccessTime As ComTypes.FILETIME
        Public ftLastWriteTime As ComTypes.FILETIME
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public dwReserved0 As Integer
        Public dwReserved1 As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public cFileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternateFileName As String
    End Structure

    ''' <summary>
    ''' Shell link (shortcut) interface; only GetPath is used
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214F9-0000-0000-C000-000000000046")> _
    Public Interface IShellLink
        Sub GetPath(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As System.Text.StringBuilder, ByVal cch As Integer, ByRef pfd As WIN32_FIND_DATA, ByVal fFlags As SLGP)
    End Interface

    ''' <summary>
    ''' IPersistFile, used to load a shortcut file into an IShellLink
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("0000010b-0000-0000-C000-000000000046")> _
    Public Interface IPersistFile
        Sub GetClassID(ByRef pClassID As Guid)
        <PreserveSig()> Function IsDirty() As Integer
        Sub Load(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFileName As String, ByVal dwMode As Integer)
    End Interface

End Class
