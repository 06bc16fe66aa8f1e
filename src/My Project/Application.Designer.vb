Namespace My
    ''' <summary>
    ''' The program starts with frmOrtho's default instance as its main form.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.RotateOrtho.frmOrtho
        End Sub
    End Class
End Namespace
