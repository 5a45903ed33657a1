Imports System.ComponentModel

''' <summary>
''' A flat button that shows an image. It takes HoverColor while the mouse is over it,
''' HighlightColor while it is pressed and HighlightHoverColor while it is pressed with the mouse
''' over it, and is drawn greyed while it is disabled.
''' </summary>
Public Class FlatButton
    Inherits Control

    Private m_image As Image
    Private m_hoverColor As Color = Color.Silver
    Private m_highlightColor As Color = Color.Gainsboro
    Private m_highlightHoverColor As Color = Color.DarkGray
    Private m_hover As Boolean
    Private m_pressed As Boolean

    Public Sub New()
        ' UserPaint with AllPaintingInWmPaint leaves the whole face to OnPaint, which clears it
        ' itself, and ResizeRedraw repaints on resize so the image stays centred.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

#Region "Properties"
    <Category("Appearance")> Public Property Image() As Image
        Get
            Return m_image
        End Get
        Set(ByVal value As Image)
            m_image = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> Public Property HoverColor() As Color
        Get
            Return m_hoverColor
        End Get
        Set(ByVal value As Color)
            ' The colour setters don't call Invalidate, so a new colour shows only at the next
            ' repaint, such as when the mouse enters.
            m_hoverColor = value
        End Set
    End Property

    <Category("Appearance")> Public Property HighlightColor() As Color
        Get
            Return m_highlightColor
        End Get
        Set(ByVal value As Color)
            m_highlightColor = value
        End Set
    End Property

    <Category("Appearance")> Public Property HighlightHoverColor() As Color
        Get
            Return m_highlightHoverColor
        End Get
        Set(ByVal value As Color)
            m_highlightHoverColor = value
        End Set
    End Property
#End Region

#Region "Methods"
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        m_hover = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        m_hover = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Only the left button marks the button pressed, but any button repaints it.
        If e.Button = MouseButtons.Left Then m_pressed = True
        Invalidate()
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ' A release of any button clears the pressed state.
        m_pressed = False
        Invalidate()
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Repainting here switches between normal and greyed drawing.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        Invalidate()
        MyBase.OnEnabledChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' A disabled button keeps BackColor whatever its state; pressed with hover is tested
        ' before pressed alone, so both flags set give HighlightHoverColor.
        Dim back As Color = BackColor
        If Enabled Then
            If m_pressed And m_hover Then
                back = m_highlightHoverColor
            ElseIf m_pressed Then
                back = m_highlightColor
            ElseIf m_hover Then
                back = m_hoverColor
            End If
        End If
        e.Graphics.Clear(back)
        If Enabled And (m_hover Or m_pressed) Then
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End If

        If Not IsNothing(m_image) Then
            ' Integer division centres the image: a 24-pixel button with a 16-pixel image gives x
            ' = (24 - 16) \ 2 = 4, and an image wider than the button gets a negative offset and
            ' is clipped on both sides.
            Dim x As Integer = (Width - m_image.Width) \ 2
            Dim y As Integer = (Height - m_image.Height) \ 2
            If Enabled Then
                e.Graphics.DrawImage(m_image, x, y, m_image.Width, m_image.Height)
            Else
                ' The chosen background colour is passed so the greyed image blends with the face
                ' just cleared.
                ControlPaint.DrawImageDisabled(e.Graphics, m_image, x, y, back)
            End If
        End If
        ' The base call comes last, so Paint handlers draw over the button.
        MyBase.OnPaint(e)
    End Sub
#End Region

End Class
