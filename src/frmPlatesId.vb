' Fills a list with plate lines from the file named by PlateValues, skipping its first line, then
' stores the first three characters of the chosen line in selected_plate and closes the form.
Option Strict Off
Option Explicit On
Friend Class frmPlatesId
	Inherits System.Windows.Forms.Form
	
    Private Sub frmPlatesId_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim j As Object
		FileOpen(45, PlateValues, OpenMode.Input)
        Try
            ' Reads and discards the header line before the loop.
            j = LineInput(45)
            Do While Not EOF(45)
                j = LineInput(45)
                List1.Items.Add(j)
            Loop
        Catch ex As System.IO.EndOfStreamException
            ' An empty file has no header and no plates, so the list stays empty.
        Finally
            FileClose(45)
        End Try
	End Sub
	Private Sub List1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List1.SelectedIndexChanged
        ' The first three characters of the chosen line are kept as the plate identifier.
        selected_plate = Microsoft.VisualBasic.Left(List1.Text, 3)
		Me.Close()
	End Sub
End Class
