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

    Private m_components As System.ComponentModel.IContainer
    Friend WithEvents columnContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents sortMenu As System.Windows.Forms.MenuItem
    Friend WithEvents images As System.Windows.Forms.ImageList

End Class
