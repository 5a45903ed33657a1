Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.IO

Public Class Sounds

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> _
    Private Shared Function PlaySound(ByVal data As [Byte](), ByVal hMod As IntPtr, ByVal hwFlags As Integer) As Integer
    End Function

    Private Const SND_ASYNC As Integer = &H1
    Private Const SND_MEMORY As Integer = &H4

    Private Shared m_silent As Boolean = False
    Public Shared Property Silent() As Boolean
        Get
            Return m_silent
        End Get
        Set(ByVal value As Boolean)
            m_silent = value
        End Set
    End Property

    Public Shared Sub Click()
        ' Silent is Shared, so it mutes clicks for every caller in the process.
        If m_silent Then
            Return
        End If

        Dim stream As Stream
        Dim buffer As Byte()

        ' If the resource is absent this returns Nothing, and stream.Length then throws.
        stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(Sounds), "clickerx.wav")
        ' In VB, New Byte(n) holds n + 1 elements, so the buffer is one byte longer than the
        ' stream.
        buffer = New Byte(CInt(stream.Length)) {}
        stream.Read(buffer, 0, Int(CInt(stream.Length)))
        ' SND_MEMORY plays directly from the buffer. SND_ASYNC returns without waiting for
        ' playback.
        PlaySound(buffer, IntPtr.Zero, SND_ASYNC Or SND_MEMORY)
    End Sub

End Class
