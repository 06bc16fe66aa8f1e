Public Class MapTests
    Private Const Degree As Double = Math.PI / 180

    ''' <summary>
    ''' Reconstructs plate 101 (unturned at 0 Ma, 7.5 degrees about latitude 0, longitude 90 at 5
    ''' Ma) with two sites at time, then opens the map as the Map menu does.
    ''' </summary>
    Private Function OpenedMap(ByVal folder As String, Optional ByVal time As String = "0") As frmInteractive
        WriteFile(folder & "rot.txt", "106 50 -20 -90 0 5", "106 70 -20 -90 90 5")
        WriteFile(folder & "plates.txt", "101, 100, 0, " & folder & "plate.gen")
        WriteFile(folder & "plate.gen", "30, 20", "40, 25")
        WriteFile(folder & "sites.txt", "10, -20, ""One""", "-30, 60, ""Two""")
        RotationFile = folder & "rot.txt"
        FeatureFile = folder & "plates.txt"
        bugfile = folder & "sites.txt"
        cnet = ""
        Dim ortho As frmOrtho = Global.RotateOrtho.My.MyProject.Forms.frmOrtho
        ortho.txtTime.Text = time
        ortho.LoadData()
        ortho.Reconstruct()
        ortho.mnuMap.PerformClick()
        Return Global.RotateOrtho.My.MyProject.Forms.frmInteractive
    End Function

    ''' <summary>
    ''' The place (x, y) that a projection gives a longitude and latitude, in picture twips.
    ''' </summary>
    Private Delegate Function Projection(ByVal lon As Double, ByVal lat As Double) As Double()

    ''' <summary>
    ''' Where the Galls projection puts a longitude and latitude on map, in picture twips.
    ''' </summary>
    Private Function Galls(ByVal map As frmInteractive, ByVal lon As Double, ByVal lat As Double) As Double()
        Dim circ As Double = map.MDraw.OrigHeight / 6
        Return {map.MDraw.OrigWidth / 2 + 2 * Math.PI * circ * Math.Cos(45 * Degree) / 360 * lon,
                map.MDraw.OrigHeight / 2 - circ * Math.Sin(lat * Degree) * (1 + Math.Cos(45 * Degree)) / (1 + Math.Cos(lat * Degree))}
    End Function

    ''' <summary>
    ''' The one outline drawn has the box of the two outline points where place puts them.
    ''' </summary>
    Private Sub AssertOutline(ByVal map As frmInteractive, ByVal place As Projection, ByVal folder As String)
        Dim a() As Double = place(30, 20)
        Dim b() As Double = place(40, 25)
        Dim outline() As Double = Assert.Single(NamedBoxes(map.MDraw, folder & "plate.gen"))
        AssertNear(Math.Min(a(0), b(0)), outline(0), 1.5)
        AssertNear(Math.Min(a(1), b(1)), outline(1), 1.5)
        AssertNear(Math.Max(a(0), b(0)), outline(2), 1.5)
        AssertNear(Math.Max(a(1), b(1)), outline(3), 1.5)
    End Sub

    ''' <summary>
    ''' Each outline point and each site marker stands where the projection puts it.
    ''' </summary>
    Private Sub AssertDrawnBy(ByVal map As frmInteractive, ByVal place As Projection, ByVal folder As String)
        Dim count As Integer = map.MDraw.Current
        AssertOutline(map, place, folder)
        For Each site() As Double In {place(-20, 10), place(60, -30)}
            Dim expected() As Double = {site(0) - 40, site(1) - 40, site(0) + 40, site(1) + 40}
            Assert.Contains(Enumerable.Range(1, count), Function(k) Bounds(map.MDraw, k).Zip(expected, Function(x, y) Math.Abs(x - y)).Max() < 0.01)
        Next
        map.MDraw.Current = count
    End Sub

    <Fact>
    Public Sub MapDrawsGridPlatesAndSitesInSansonThenGalls()
        Dim folder As String = NewFolder("map")
        Dim map As frmInteractive = OpenedMap(folder)
        Dim cr As Double = map.MDraw.OrigWidth / 2
        Dim ct As Double = map.MDraw.OrigHeight / 2
        Dim circ As Double = ct / 3
        Try
            AssertDrawnBy(map, Function(lon, lat) {cr + 0.8 * circ * lon * Degree * Math.Cos(lat * Degree), ct - 0.8 * circ * lat * Degree}, folder)
            ' The equator of the grid runs from -180 to 180 degrees.
            Dim count As Integer = map.MDraw.Current
            Assert.Contains(Enumerable.Range(1, count), Function(k) Math.Abs(Bounds(map.MDraw, k)(2) - Bounds(map.MDraw, k)(0) - 1.6 * circ * Math.PI) < 2 And Bounds(map.MDraw, k)(1) = Int(ct) And Bounds(map.MDraw, k)(3) = Int(ct))
            map.MDraw.Current = count

            map.Option2.Checked = True

            AssertDrawnBy(map, Function(lon, lat) Galls(map, lon, lat), folder)
        Finally
            map.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ZoomCenterThenAClickCentresTheClickedPointAndZoomsIn()
        Dim map As frmInteractive = OpenedMap(NewFolder("zoom"))
        Dim draw As AxMetaDrawLib.AxMetaDraw = map.MDraw
        Dim tx As Double = Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelX()
        Dim ty As Double = Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelY()
        Dim click As Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Try
            ' The last object is the second site's label, drawn at the site's picture point.
            Dim site() As Double = Bounds(draw, draw.Current)
            Dim x As Integer = CInt((site(0) * draw.PicXSize / draw.PicWidth - draw.PicXOfs) / tx)
            Dim y As Integer = CInt((site(1) * draw.PicYSize / draw.PicHeight - draw.PicYOfs) / ty)

            map.Command3.PerformClick()
            click.Invoke(draw, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})

            Assert.Equal(1.2 * 1.5 * draw.OrigWidth, draw.PicXSize, 6)
            site = Bounds(draw, draw.Current)
            AssertNear(draw.OrigWidth / 2, site(0), 10)
            AssertNear(draw.OrigHeight / 2, site(1), 10)
            ' The click ended the mode: another click changes nothing.
            click.Invoke(draw, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
            Assert.Equal(1.2 * 1.5 * draw.OrigWidth, draw.PicXSize, 6)
        Finally
            map.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AFutureTimeStaysInTheFutureWhenTheProjectionChanges()
        Dim folder As String = NewFolder("future")
        Dim map As frmInteractive = OpenedMap(folder, "-10")
        ' -10 Ma is twice the 5 Ma rotation backwards: -15 degrees about latitude 0, longitude 90.
        Dim c As Double = Math.Cos(-15 * Degree)
        Dim sn As Double = Math.Sin(-15 * Degree)
        Dim place As Projection = Function(lon, lat)
                                      Dim x As Double = Math.Cos(lat * Degree) * Math.Cos(lon * Degree)
                                      Dim y As Double = Math.Cos(lat * Degree) * Math.Sin(lon * Degree)
                                      Dim z As Double = Math.Sin(lat * Degree)
                                      Return Galls(map, Math.Atan2(y, x * c + z * sn) / Degree, Math.Asin(z * c - x * sn) / Degree)
                                  End Function
        Try
            map.Option2.Checked = True

            AssertOutline(map, place, folder)
        Finally
            map.Close()
        End Try
    End Sub
End Class
