''' <summary>
''' Checks the plate reconstruction window and the module routines beneath it: each test writes
''' small rotation, plate, outline and site files into a fresh folder, points the shared file
''' settings at them and inspects drawn object boxes, module arrays or the window's message list.
''' LoadedOrtho must run before Reconstruct, since loading reads the settings it sets. The drawing
''' checks rely on MDraw.Current holding the last object's index, so a step that moves Current puts
''' it back before NamedBoxes counts objects.
''' </summary>
Public Class OrthoTests
    ''' <summary>
    ''' Converts degrees to radians; 15 * Degree is about 0.2618.
    ''' </summary>
    Private Const Degree As Double = Math.PI / 180

    ''' <summary>
    ''' Points the settings at the files and loads them into the main window.
    ''' </summary>
    Private Function LoadedOrtho(ByVal folder As String, ByVal time As String) As frmOrtho
        ' These shared settings are read by LoadData, so they are set before it runs.
        RotationFile = folder & "rot.txt"
        FeatureFile = folder & "plates.txt"
        bugfile = folder & "sites.txt"
        Dim ortho As frmOrtho = Global.RotateOrtho.My.MyProject.Forms.frmOrtho
        ortho.txtTime.Text = time
        ortho.txtLat.Text = "0"
        ortho.txtLong.Text = "0"
        ortho.LoadData()
        Return ortho
    End Function

    <Fact>
    Public Sub ReconstructingPutsTheOutlineWhereTheInterpolatedRotationSendsIt()
        Dim folder As String = NewFolder("ortho")
        ' Plate 101 turns 30 degrees by 20 Ma about the pole at latitude 0, longitude 90 (the
        ' file stores each field with its offset).
        WriteFile(folder & "rot.txt", "106 50 -20 -90 0 5 now", "106 70 -20 -90 90 5 then")
        WriteFile(folder & "plates.txt", "101, 100, 0, " & folder & "plate.gen")
        WriteFile(folder & "plate.gen", "0, 0", "10, 0")
        WriteFile(folder & "sites.txt", "5, 5, ""Here""")
        ' At 10 Ma the angle is interpolated halfway between 0 at 0 Ma and 30 at 20 Ma, giving 15.
        Dim ortho As frmOrtho = LoadedOrtho(folder, "10")
        ortho.txtLong.Text = "10"

        ortho.Reconstruct()

        ' The first object is the globe: its box gives the centre and radius.
        Dim count As Integer = ortho.MDraw.Current
        ' Bounds moves Current to object 1, so the saved count is put back before NamedBoxes,
        ' which reads Current as the number of objects to scan.
        Dim globe() As Double = Bounds(ortho.MDraw, 1)
        Dim cr As Double = (globe(0) + globe(2)) / 2
        Dim ct As Double = (globe(1) + globe(3)) / 2
        Dim R As Double = (globe(2) - globe(0)) / 2
        ortho.MDraw.Current = count
        ' At 10 Ma the turn is 15 degrees: (0, 0) goes to (cos 15, 0, -sin 15) and (10, 0) to
        ' (cos 10 cos 15, sin 10, -cos 10 sin 15); seen from longitude 10 both turn 10 degrees west.
        Dim outline As Double() = Assert.Single(NamedBoxes(ortho.MDraw, folder & "plate.gen"))
        Dim c10 As Double = Math.Cos(10 * Degree)
        Dim s10 As Double = Math.Sin(10 * Degree)
        ' Screen x is the point's dot product with the east vector at longitude 10, (-sin 10, cos
        ' 10, 0), and screen y is ct minus z times R, so x1 and y2 come from (0, 0) and y1 and x2
        ' from (10, 0): about cr - 0.168 R, ct + 0.255 R, cr + 0.006 R and ct + 0.259 R.
        AssertNear(cr - Math.Cos(15 * Degree) * s10 * R, outline(0), 2)
        AssertNear(ct + c10 * Math.Sin(15 * Degree) * R, outline(1), 2)
        AssertNear(cr + s10 * c10 * (1 - Math.Cos(15 * Degree)) * R, outline(2), 2)
        AssertNear(ct + Math.Sin(15 * Degree) * R, outline(3), 2)
    End Sub

    <Fact>
    Public Sub ReconstructSkipsPlatesSwitchedOffOrOutsideTheirAges()
        Dim folder As String = NewFolder("skip")
        WriteFile(folder & "rot.txt", "106 50 -20 -90 0 5", "106 70 -20 -90 0 5")
        ' A plate is drawn when the time lies between its second and third fields: at 10 Ma young
        ' (5 to 0) and old (100 to 15) fall outside, while ended (100 to 8) does not.
        WriteFile(folder & "plates.txt", "101, 100, 0, " & folder & "on.gen", "101, 100, 0, " & folder & "off.gen",
                  "101, 5, 0, " & folder & "young.gen", "101, 100, 15, " & folder & "old.gen", "101, 100, 8, " & folder & "ended.gen")
        For Each name As String In {"on", "off", "young", "old", "ended"}
            WriteFile(folder & name & ".gen", "0, 0", "10, 0")
        Next
        Dim ortho As frmOrtho = LoadedOrtho(folder, "10")
        ' Index 2 is the second plates line, off.gen; 0 switches that plate off, and it is set
        ' here after loading.
        PlateON(2) = 0

        ortho.Reconstruct()

        Assert.Single(NamedBoxes(ortho.MDraw, folder & "on.gen"))
        Assert.Empty(NamedBoxes(ortho.MDraw, folder & "off.gen"))
        Assert.Empty(NamedBoxes(ortho.MDraw, folder & "young.gen"))
        Assert.Empty(NamedBoxes(ortho.MDraw, folder & "old.gen"))
        Assert.Single(NamedBoxes(ortho.MDraw, folder & "ended.gen"))
    End Sub

    <Fact>
    Public Sub OutlineReadersMarkEachNewPartWith1000AndReportMissingFiles()
        Dim folder As String = NewFolder("outlines")
        WriteFile(folder & "a.gen", "1, 2", "1000, 1000", "3, 4")
        ' In a .pla file a third field of 3 starts a new part, so Readfile puts 1000 before 10 and
        ' 12 but not before 11; lencon is the last index, 4 for five entries.
        WriteFile(folder & "b.pla", """7""", """Plate""", "10, 20, 3", "11, 21, 2", "12, 22, 3")

        filename = folder & "a.gen"
        Readfile()
        Assert.Equal(2, lencon)
        Assert.Equal(New Single() {1, 1000, 3}, longitude.Take(3))
        Assert.Equal(New Single() {2, 1000, 4}, latitude.Take(3))

        filename = folder & "b.pla"
        Readfile()
        Assert.Equal(4, lencon)
        Assert.Equal(New Single() {1000, 10, 11, 1000, 12}, longitude.Take(5))
        Assert.Equal(New Single() {1000, 20, 21, 1000, 22}, latitude.Take(5))

        filename = folder & "none.pla"
        Readfile()
        Assert.Contains("Missing:" & folder & "none.pla", Global.RotateOrtho.My.MyProject.Forms.frmOrtho.List1.Items.Cast(Of String)())

        ' A point shapefile gives no outline points.
        Dim spec As New CFileName
        spec.SetFileSpec = folder & "sites.shp"
        Dim writer As New CShapeFile
        writer.SetFileSpec(spec, CShapeFile.OPENCREATE.CREATEIT, CShapeFile.SHAPEFILETYPE.typePoint)
        Dim site As Object = New CPoint With {.X = 1, .Y = 2}
        writer.Add(site)
        Closed(writer)
        filename = folder & "sites.shp"
        Readfile()
        ' No points leaves lencon at -1, one below the first index.
        Assert.Equal(-1, lencon)
    End Sub

    <Fact>
    Public Sub RotationFieldsLoseTheirOffsetsAndACorruptLineIsReported()
        Dim folder As String = NewFolder("rotfile")
        WriteFile(folder & "rot.txt", "106 60 30 30 15 5 AFR-NAM", "206 70 20 -40 30 106")
        RotationFile = folder & "rot.txt"

        Open_Rotation_File()

        ' Traced from the first line: plate 106 and reference 5 lose 5, age 60 loses 50, latitude
        ' 30 gains 20, longitude 30 changes sign and angle 15 is divided by three.
        Assert.Equal(2, parlen)
        Assert.Equal(New Single() {101, 10, 50, -30, 5, 0}, Enumerable.Range(1, 6).Select(Function(f) par(f, 1)))
        Assert.Equal("AFR-NAM", rottext(1))
        Assert.Equal(New Single() {201, 20, 40, 40, 10, 101}, Enumerable.Range(1, 6).Select(Function(f) par(f, 2)))
        Assert.Equal("!", rottext(2))

        WriteFile(folder & "rot.txt", "106 60 30 30 15 5 fine", "106 sixty 30 30 15 5 bad")
        Open_Rotation_File()
        Dim messages = Global.RotateOrtho.My.MyProject.Forms.frmOrtho.List1.Items.Cast(Of String)()
        Assert.Contains("Rotation File Corrupt", messages)
        Assert.Contains("At:2  bad", messages)
    End Sub

    <Fact>
    Public Sub AdderComposesRotationsWhoseFieldsOnlyShareASum()
        ' Poles (10, 20) and (30, 10), 5 degrees each: 10 + 20 + 5 = 30 + 10 - 5, yet the turns
        ' do not cancel. Quaternions give the combined angle from the angle between the poles.
        Dim amt, phit, thett As Object
        adder(10, 20, 5, 30, 10, 5, amt, phit, thett)

        Dim poles As Double = Math.Sin(10 * Degree) * Math.Sin(30 * Degree) + Math.Cos(10 * Degree) * Math.Cos(30 * Degree) * Math.Cos(10 * Degree)
        ' Scalar part of the product of two quaternions with half angle 2.5 degrees, where poles
        ' is the cosine between the pole vectors (about 0.9267): w is about 0.99633, so the
        ' combined angle is about 9.81 degrees.
        Dim w As Double = Math.Cos(2.5 * Degree) ^ 2 - Math.Sin(2.5 * Degree) ^ 2 * poles
        AssertNear(2 * Math.Acos(w) / Degree, Math.Abs(thett), 0.01)
    End Sub

    <Fact>
    Public Sub RotfndInterpolatesBetweenRecordsAndChainsToPlateZero()
        Dim folder As String = NewFolder("rotfnd")
        ' Africa (701) turns 30 degrees by 20 Ma; South America (201) turns 8 degrees by 10 Ma
        ' relative to Africa, all about the pole at latitude 0, longitude 90.
        WriteFile(folder & "rot.txt", "706 50 -20 -90 0 5", "706 70 -20 -90 90 5",
                  "206 50 -20 -90 0 706", "206 60 -20 -90 24 706", "206 70 -20 -90 48 706")
        RotationFile = folder & "rot.txt"
        Open_Rotation_File()

        ' rotfnd fills one rot row per plate for 10 Ma and sets inc to the row count; South
        ' America's row is chained through Africa, so its reference plate in column 4 becomes 0.
        rotfnd(10, inc)

        Assert.Equal(2, inc)
        For row As Integer = 1 To 2
            Assert.Equal(0.0, rot(row, 4))
            Dim lat As Object = 0
            Dim lon As Object = 0
            rotate_point(rot(row, 1), rot(row, 2), rot(row, 3), lat, lon)
            ' (0, 0) turns south by the plate's total angle: 15 for Africa, 15 + 8 for South America.
            AssertNear(If(rot(row, 5) = 701, -15, -23), lat, 0.01)
            AssertNear(0, lon, 0.01)
        Next
    End Sub
End Class
