''' <summary>
''' Form holding a WebBrowser control, with a click handler that returns it to the previously
''' visited page.
''' </summary>
Public Class frmModelNotes

    Private Sub btnBrowserBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        WebBrowser1.GoBack()
    End Sub

    Private Sub frmModelNotes_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
End Class
