''' <summary>
''' Closes the dialog when either Command1 or the form itself is clicked, after showing a wait
''' cursor and a "Wait" caption. The cancel and load handlers have empty bodies.
''' </summary>
Friend Class Dialog
    Private Sub CancelButton_Click()

    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Me.Text = "Wait........"
        ' The wait cursor is shown only between these two assignments, and the arrow is restored
        ' before Close.
        Cursor.Current = System.Windows.Forms.Cursors.Arrow
        Me.Close()
    End Sub
   
    Private Sub Dialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Me.Text = "Wait........"
        Cursor.Current = System.Windows.Forms.Cursors.Arrow
        Me.Close()
    End Sub


    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
