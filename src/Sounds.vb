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
    ' The sound playing reads its buffer after Click has returned, so it stays pinned until the next.
    Private Shared m_playing As GCHandle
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
        stream.Read(buffer, 0, CInt(stream.Length))
        stream.Close()
        ' SND_MEMORY plays directly from the buffer. SND_ASYNC returns without waiting for
        ' playback.
        Dim played As GCHandle = m_playing
        m_playing = GCHandle.Alloc(buffer, GCHandleType.Pinned)
        PlaySound(buffer, IntPtr.Zero, SND_ASYNC Or SND_MEMORY)
        ' A new sound stops the one before it, whose buffer is then let go.
        If played.IsAllocated Then played.Free()
    End Sub

End Class
