''' <summary>
''' Checks the plate list window: on Show it reads the file named by PlateValues, skips the header
''' line and lists the rest, and choosing a line stores its leading code in selected_plate and
''' closes the window.
''' </summary>
Public Class PlatesIdTests
    <Fact>
    Public Sub ListSkipsTheHeaderAndChoosingALineKeepsItsCodeAndCloses()
        Dim folder As String = NewFolder("plateids")
        WriteFile(folder & "ids.txt", "Code Plate", "101 North America", "201 South America", "701 Africa")
        ' An empty file gives an empty list and leaves the file number free for the next list.
        File.WriteAllText("C:/plateids/empty.txt", "")
        PlateValues = folder & "empty.txt"
        Using empty As New frmPlatesId
            empty.Show()
            Assert.Empty(empty.List1.Items)
        End Using

        PlateValues = folder & "ids.txt"
        Dim list As New frmPlatesId

        list.Show()
        Assert.Equal(New String() {"101 North America", "201 South America", "701 Africa"}, list.List1.Items.Cast(Of String)())
        ' Index 1, counted from 0, is 201 South America; setting it is enough to choose that line.
        list.List1.SelectedIndex = 1

        Assert.Equal("201", selected_plate)
        Assert.True(list.IsDisposed)
    End Sub
End Class
