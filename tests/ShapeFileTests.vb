''' <summary>
''' Exercises CShapeFile writing and reading, CFileName checks, shape distances and Read_ShapeFile,
''' which flattens a shapefile and its DBF table into the rsShapes recordset. Writers are opened
''' with CREATEIT and a shape type, filled with shapes built by MakePart, then closed through Closed
''' so that a new CShapeFile can reopen the file with OPENIT. Errors are caught with Try and read
''' from Err.Number, and message boxes are caught by Answered.
''' </summary>
Public Class ShapeFileTests
    ''' <summary>
    ''' Writes two polyline records, the first with parts of two and three points and the second
    ''' with one part, and returns the spec so a test can reopen the file.
    ''' </summary>
    Private Function WritePolylines(ByVal folder As String) As CFileName
        Dim spec As New CFileName
        spec.SetFileSpec = folder & "lines.shp"
        Dim writer As New CShapeFile
        writer.SetFileSpec(spec, CShapeFile.OPENCREATE.CREATEIT, CShapeFile.SHAPEFILETYPE.typePolyLine)
        Dim first As New CPolyLine
        first.Add(MakePart(1, 2, 3, 4))
        first.Add(MakePart(-5, 6, 7, -8, 9, 10))
        writer.Add(first)
        Dim second As New CPolyLine
        second.Add(MakePart(20, 30, 21, 31))
        writer.Add(second)
        Closed(writer)
        Return spec
    End Function

    <Fact>
    Public Sub PolylinesWrittenThroughCShapeFileReadBackWithTheirExtent()
        Dim reader As New CShapeFile
        reader.SetFileSpec(WritePolylines(NewFolder("lines")), CShapeFile.OPENCREATE.OPENIT)

        Assert.Equal(CShapeFile.SHAPEFILETYPE.typePolyLine, reader.FileType)
        Assert.Equal(2, reader.Count)
        Dim first As CPolyLine = reader.Item(1)
        Assert.Equal(2, first.Count)
        Assert.Equal(New Double() {1, 2, 3, 4}, Coordinates(first.Item(1)))
        Assert.Equal(New Double() {-5, 6, 7, -8, 9, 10}, Coordinates(first.Item(2)))
        Dim second As CPolyLine = reader.Item(2)
        Assert.Equal(New Double() {20, 30, 21, 31}, Coordinates(second.Item(1)))
        ' The extent spans every point of every record: x from -5 to 21 and y from -8 to 31, with
        ' the limits taken from both records.
        Assert.Equal(-5.0, reader.Left_Renamed)
        Assert.Equal(21.0, reader.Right_Renamed)
        Assert.Equal(-8.0, reader.Bottom)
        Assert.Equal(31.0, reader.Top)
        Closed(reader)
    End Sub

    <Fact>
    Public Sub RecordsAddedInASessionAndANullRecordReadBackThenAndAfterReopening()
        Dim spec As New CFileName
        spec.SetFileSpec = NewFolder("session") & "lines.shp"
        Dim writer As New CShapeFile
        writer.SetFileSpec(spec, CShapeFile.OPENCREATE.CREATEIT, CShapeFile.SHAPEFILETYPE.typePolyLine)
        Closed(writer)
        Dim shapes As New CShapeFile
        ' The empty file is closed and reopened before adding, so Add here extends an existing
        ' file; both records read back before and after another close.
        shapes.SetFileSpec(spec, CShapeFile.OPENCREATE.OPENIT)
        Assert.Equal(0, shapes.Count)

        Dim line As Object = New CPolyLine
        line.Add(MakePart(1, 2, 3, 4))
        shapes.Add(line)
        Dim empty As Object = New CPolyLine
        ' MakeNull is reached through the _IShape interface; the record is stored as a null shape
        ' and reads back as one.
        CType(empty, _IShape).MakeNull = True
        shapes.Add(empty)

        Assert.Equal(New Double() {1, 2, 3, 4}, Coordinates(CType(shapes.Item(1), CPolyLine).Item(1)))
        Assert.True(CType(shapes.Item(2), _IShape).IsNull)
        Closed(shapes)
        shapes = New CShapeFile
        shapes.SetFileSpec(spec, CShapeFile.OPENCREATE.OPENIT)
        Assert.Equal(2, shapes.Count)
        Assert.True(CType(shapes.Item(2), _IShape).IsNull)
        Closed(shapes)
    End Sub

    <Fact>
    Public Sub ASpecWhoseOnlyDotIsInAFolderIsRefused()
        Dim spec As New CFileName
        Dim raised As Integer
        Try
            ' The only dot belongs to the folder maps.old, and the file name plates has no
            ' extension, so SetFileSpec raises invalidFileSpec.
            spec.SetFileSpec = "C:\maps.old\plates"
        Catch
            raised = Err.Number
        End Try
        Assert.Equal(CInt(CFileName.C_FileName_ERRORS.invalidFileSpec), raised)
    End Sub

    <Fact>
    Public Sub DistanceFindsTheNearestSegmentAwayFromTheNearestVertex()
        ' (0, 3.5) is the nearest vertex, 2.5 away, but the edge along y = 0 is 1 away.
        Dim here As _IShape = New CPoint With {.X = 0, .Y = 1}
        Dim line As Object = New CPolyLine
        ' The segment from (-100, 0) to (100, 0) passes 1 below the point, closer than any vertex;
        ' the polygon's edges include the same segment, so both distances are 1 to nine places.
        line.Add(MakePart(-100, 0, 100, 0, 100, 3, 0, 3.5))
        Dim ring As Object = New CPolygon
        ring.Add(MakePart(-100, 0, 100, 0, 0, 3.5, -100, 0))

        Assert.Equal(1.0, here.Distance(line), 9)
        Assert.Equal(1.0, here.Distance(ring), 9)
    End Sub

    <Fact>
    Public Sub ARecordWhosePartsDoNotFitTheFileRaises527()
        Dim spec As CFileName = WritePolylines(NewFolder("broken"))
        ' NumParts of the first record: 100-byte header, 8-byte record header, type and box.
        Using shp As New FileStream("C:/broken/lines.shp", FileMode.Open)
            ' Offset 144 = 100 + 8 + 4 + 32: main header, record header, shape type and the four
            ' doubles of the box, so the write lands on NumParts.
            shp.Position = 100 + 8 + 4 + 32
            ' NumParts becomes 1000000, far more parts than the record's bytes hold.
            shp.Write(BitConverter.GetBytes(1000000), 0, 4)
        End Using
        Dim reader As New CShapeFile
        reader.SetFileSpec(spec, CShapeFile.OPENCREATE.OPENIT)
        Dim raised As Integer
        Try
            ' Reading the record, not opening the file, raises vbObjectError + 527.
            reader.Item(1)
        Catch
            raised = Err.Number
        End Try
        Assert.Equal(vbObjectError + 527, raised)
        Closed(reader)
    End Sub

    ''' <summary>
    ''' Two polygons, the second of two parts, with a two-row attribute table.
    ''' </summary>
    Private Sub WritePlates(ByVal folder As String, ByVal names() As String, ByVal kinds As String, ByVal ParamArray rows()() As String)
        ' The second polygon's first part has only two points and is not closed; its second part
        ' is a closed ring of four. Each rows entry is one DBF record, matched to the shapes in
        ' order.
        Dim spec As New CFileName
        spec.SetFileSpec = folder & "plates.shp"
        Dim writer As New CShapeFile
        writer.SetFileSpec(spec, CShapeFile.OPENCREATE.CREATEIT, CShapeFile.SHAPEFILETYPE.typePolygon)
        Dim first As New CPolygon
        first.Add(MakePart(10, 0, 20, 0, 15, 5))
        writer.Add(first)
        Dim second As New CPolygon
        second.Add(MakePart(-70, -10, -60, -10))
        second.Add(MakePart(-80, 5, -75, 6, -78, 9, -80, 5))
        writer.Add(second)
        Closed(writer)
        WriteDbf(folder & "plates.DBF", names, kinds, rows)
    End Sub

    <Fact>
    Public Sub ReadShapeFileGivesARecordPerPartWithItsShapesAttributes()
        Dim folder As String = NewFolder("table")
        WritePlates(folder, {"NAME", "AGE"}, "CN", {"Africa", "120.5"}, {"Nazca", ""})

        Read_ShapeFile(folder & "plates.shp")

        ' One recordset row per part, not per shape: shape 1 gives one row and shape 2 gives two,
        ' each with SHP and PART counted from 1 and POINTS as that part's point count.
        Assert.Equal(3, rsShapes.RecordCount)
        rsShapes.MoveFirst()
        Assert.Equal({1, 1, 3}, {rsShapes.Fields("SHP").Value, rsShapes.Fields("PART").Value, rsShapes.Fields("POINTS").Value})
        Assert.Equal("Africa", rsShapes.Fields("NAME").Value)
        Assert.Equal(120.5, rsShapes.Fields("AGE").Value)
        Assert.Equal(New Single() {0, 0, 5}, rsShapes.Fields("LatArray").Value)
        Assert.Equal(New Single() {10, 20, 15}, rsShapes.Fields("LongArray").Value)
        rsShapes.MoveNext()
        Assert.Equal({2, 1, 2}, {rsShapes.Fields("SHP").Value, rsShapes.Fields("PART").Value, rsShapes.Fields("POINTS").Value})
        Assert.Equal("Nazca", rsShapes.Fields("NAME").Value)
        ' A blank numeric value reads back as Null.
        Assert.Null(rsShapes.Fields("AGE").Value)
        rsShapes.MoveNext()
        Assert.Equal({2, 2, 4}, {rsShapes.Fields("SHP").Value, rsShapes.Fields("PART").Value, rsShapes.Fields("POINTS").Value})
        Assert.Equal("Nazca", rsShapes.Fields("NAME").Value)
        ' The third row's coordinates are read from LatArray2 and LongArray2; latitudes come from
        ' Y and longitudes from X.
        Assert.Equal(New Single() {5, 6, 9, 5}, rsShapes.Fields("LatArray2").Value)
        Assert.Equal(New Single() {-80, -75, -78, -80}, rsShapes.Fields("LongArray2").Value)
        rsShapes.MoveNext()
        Assert.True(rsShapes.EOF)
        ' No file of this name is left in the folder after reading.
        Assert.False(File.Exists("C:/table/Jx23fxeZ.DBF"))
    End Sub

    <Fact>
    Public Sub ADbfFieldNamedLikeAShapeColumnIsRenamed()
        Dim folder As String = NewFolder("clash")
        WritePlates(folder, {"POINTS"}, "N", {"7"}, {"8"})

        Read_ShapeFile(folder & "plates.shp")

        rsShapes.MoveFirst()
        ' A DBF field named POINTS clashes with the point-count column, so it becomes POINTS_1 and
        ' keeps its value 7, while POINTS still holds 3.
        Assert.Equal("POINTS_1", rsShapes.Fields(0).Name)
        Assert.Equal(7.0, rsShapes.Fields(0).Value)
        Assert.Equal(3, rsShapes.Fields("POINTS").Value)
    End Sub

    <Fact>
    Public Sub ReadShapeFileKeepsEveryPointOfAPartOfMoreThan50001()
        Dim folder As String = NewFolder("coast")
        ' 100004 values make 50002 points, with point k at x = 2k/1000 and y = (2k + 1)/1000; the
        ' last, k = 50001, has y = 100.003.
        Dim points As CPart = MakePart(Enumerable.Range(0, 100004).Select(Function(k) k / 1000.0).ToArray())
        Dim line As New CPolyLine
        line.Add(points)
        Dim ring As New CPolygon
        ring.Add(points)
        Dim cloud As New CMultiPoint
        ' The multipoint takes the same points one by one, while the line and the ring share the
        ' one CPart.
        For Each aPoint As CPoint In points
            cloud.Add(aPoint)
        Next
        Dim kinds() As CShapeFile.SHAPEFILETYPE = {CShapeFile.SHAPEFILETYPE.typePolyLine, CShapeFile.SHAPEFILETYPE.typePolygon, CShapeFile.SHAPEFILETYPE.typeMultiPoint}
        Dim shapes() As Object = {line, ring, cloud}

        For k As Integer = 0 To 2
            Dim spec As New CFileName
            spec.SetFileSpec = folder & "coast" & k & ".shp"
            Dim writer As New CShapeFile
            writer.SetFileSpec(spec, CShapeFile.OPENCREATE.CREATEIT, kinds(k))
            writer.Add(shapes(k))
            Closed(writer)
            WriteDbf(folder & "coast" & k & ".DBF", {"NAME"}, "C", {"Coast"})

            ' Answered returns no captions, so reading showed no message box for any of the three
            ' shape types.
            Assert.Empty(Answered(Sub() Read_ShapeFile(folder & "coast" & k & ".shp")))

            rsShapes.MoveFirst()
            Assert.Equal(50002, rsShapes.Fields("POINTS").Value)
            ' LatArray holds Singles, so the expected value is rounded to Single first.
            Assert.Equal(CSng(100.003), CType(rsShapes.Fields("LatArray").Value, Single())(50001))
            Assert.Equal("Coast", rsShapes.Fields("NAME").Value)
        Next
    End Sub

    <Fact>
    Public Sub ReadShapeFileReportsAFailureAfterAMissingTable()
        Dim folder As String = NewFolder("zfile")
        Dim spec As New CFileName
        spec.SetFileSpec = folder & "z.shp"
        Dim writer As New CShapeFile
        ' A PolyLineZ file with no DBF table beside it.
        writer.SetFileSpec(spec, CShapeFile.OPENCREATE.CREATEIT, CShapeFile.SHAPEFILETYPE.typePolyLineZ)
        Closed(writer)

        ' The missing table's message comes first, and the unread type still reaches ErrHandler.
        Dim captions As Collections.Generic.List(Of String) = Answered(Sub() Read_ShapeFile(folder & "z.shp"))

        Assert.Equal(2, captions.Count)
        Assert.StartsWith("DBF Error", captions(0))
        Assert.StartsWith("SHAPE Error", captions(1))
        ' After the failure rsShapes is left as Nothing.
        Assert.Null(rsShapes)
    End Sub
End Class
