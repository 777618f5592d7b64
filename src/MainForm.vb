''' <summary>
''' Main window; its About menu item opens AboutBox1 modally, owned here.
''' </summary>
Public Class MainForm

    Private Sub AboutToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.ShowDialog(Me)
    End Sub

End Class
