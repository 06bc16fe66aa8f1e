Module ESRI
    ''' <summary>
    ''' Fills longitude/latitude from the shapefile named by filename, with 1000 ending each part.
    ''' lencon ends as the index of the last entry.
    ''' </summary>
    Sub read_shape_files()

        Dim FileSpec As New CFileName
        Dim FN As New CFileName
        Dim lTest As Integer
        Dim oFields As Object
        Dim vTest As Object
        Dim iPart As Integer
        Dim vPartPoint As Object
        Dim lFieldIndex As Integer
        Dim iPointCount As Integer
        Dim oShape As _IShape
        Dim j As Integer
        Dim oPoint As CPoint
        Dim oPartPoint As CPoint
        Dim oSimpleMultiPoint As CMultiPoint
        Dim vSimpleMultiPoint As Object
        Dim oMultiPoint As CMultiPoint
        Dim oPart As CPart
        Dim oPolygon As CPolygon
        Dim vPolygon As Object
        Dim lngfirst As Integer
        Dim oPolyline As CPolyLine
        Dim vPolyline As Object

        Dim i As Integer
        Dim Shp As New CShapeFile
        Dim simple_shp As New CShapeFile
        ' In this example a CFileName object is used to identify a
        ' specific shapefile. CfileName setfilepath identifies the
        ' directory and fileName the shapefile name

        ' DESIGN NOTE
        ' It is not necessary to destroy objects because each
        ' method that creates an absolute objects results in
        ' a destroy command to its self.
        '
        ' As a general rule don't set objects to nothing just
        ' let then self destruct they do it very nicely thank you.

        Dim vPath As Object
        Dim vFileName As Object
        ' FileClose with no arguments closes every file opened with FileOpen, including any left
        ' open by an earlier read.
        FileClose()

        On Error GoTo errhandler

        vFileName = filename
        ' A colon as the second character means a drive-rooted path. Any other name is prefixed
        ' with vPath.
        If Mid(vFileName, 2, 1) <> ":" Then
            vFileName = vPath + filename
        End If
        FileSpec.SetFileSpec = vFileName

        ' The CreateNew Enumeration option (OPEN or CREATE)
        ' Only to be used if type is specified as Typenullshape and
        ' The SinglePart Enumeration option (MULTI or SINGLE)
        ' The Shapefile object identifies the nature of the file
        ' not its physical state OPEN the shape file as SINGLE SHAPE which is
        ' ESRI's nomenclature for simple feature
        Shp.SetFileSpec(FileSpec, CShapeFile.OPENCREATE.OPENIT, _
        CShapeFile.SHAPEFILETYPE.typeNullShape)

        ' Shapes are indexed from 1 to Count.
        lTest = Shp.Count

        ' the shape file type is determined Ie Point, polyline, polygone, multipoint, Null shape (type not known)
        ' the filetype can not be set only read using enumeration cshapefile.shapefiletype.typeType
        ' this is type typpedef found within the ccshape.dll see pragma section header files (mshape.tlb)

        ' lencon counts the entries written so far and is the next free index. Point and
        ' multipoint files write no entries, so they end with lencon -1.
        lencon = 0 'total number of points read from file (continuos)
        Select Case Shp.FileType

            Case CShapeFile.SHAPEFILETYPE.typePoint

                ' Point files store no coordinates. Each item is only fetched and tested for null.
                For lFieldIndex = 1 To lTest 'lTest holds the total number of shapes

                    oPoint = Shp.Item(lFieldIndex) 'Return item at index lfieldindex
                    oShape = oPoint 'oshape provides access to the a  simple feature method or property
                    oPartPoint = New CPoint
                    If Not oShape.IsNull Then ' test for validity

                    End If
                Next

            Case CShapeFile.SHAPEFILETYPE.typeMultiPoint


                For lFieldIndex = 1 To lTest


                    oMultiPoint = Shp.Item(lFieldIndex)
                    oShape = oMultiPoint

                    If Not oShape.IsNull Then
                        ' One new multipoint per non-null item goes into simple_shp. No
                        ' coordinates reach longitude/latitude.
                        oSimpleMultiPoint = New CMultiPoint 'Create an oMultiPoint
                        For Each oPoint In oMultiPoint 'Enumerate through the shapes points
                        Next

                        vSimpleMultiPoint = oSimpleMultiPoint
                        simple_shp.Add(vSimpleMultiPoint)
                        oSimpleMultiPoint = vSimpleMultiPoint

                    End If
                Next

            Case CShapeFile.SHAPEFILETYPE.typePolyLine

                For lFieldIndex = 1 To lTest
                    oPolyline = Shp.Item(lFieldIndex)
                    oShape = oPolyline
                    If Not oShape.IsNull Then
                        For Each oPart In oPolyline 'Enumeratethrough the parts collection
                            iPart = 1
                            For Each oPoint In oPart
                                longitude(lencon) = oPoint.X
                                latitude(lencon) = oPoint.Y
                                lencon = lencon + 1
                                iPart = iPart + 1
                            Next
                            ' 1000 lies outside every longitude and latitude range, so readers can
                            ' tell a part break from a real point.
                            longitude(lencon) = 1000
                            latitude(lencon) = 1000
                            lencon = lencon + 1
                        Next
                    End If
                Next
            Case CShapeFile.SHAPEFILETYPE.typePolygon
                For lFieldIndex = 1 To lTest
                    oPolygon = Shp.Item(lFieldIndex)
                    oShape = oPolygon
                    If Not oShape.IsNull Then
                        For Each oPart In oPolygon 'Enumerate through the parts collection
                            iPart = 1
                            For Each oPoint In oPart
                                longitude(lencon) = oPoint.X
                                latitude(lencon) = oPoint.Y


                                ' lngfirst keeps the index of the part's first point so the ring
                                ' can be closed.
                                If iPart = 1 Then
                                    lngfirst = lencon
                                End If
                                lencon = lencon + 1
                                iPart = iPart + 1
                            Next
                            ' The first point is repeated to close the ring, then the break marker
                            ' follows. For example, a three-point part at 0–2 puts point 0 again
                            ' at 3 and 1000 at 4, and the next part starts at 5.
                            longitude(lencon) = longitude(lngfirst)
                            latitude(lencon) = latitude(lngfirst)
                            lencon = lencon + 1
                            longitude(lencon) = 1000
                            latitude(lencon) = 1000
                            lencon = lencon + 1
                        Next
                    End If
                Next
            Case Else
                ' This goes to errhandler, which passes error 9999 on to the caller.
                Err.Raise(9999, "button click", "Unsupported shape type")
        End Select
        ' This turns the count into the last index. Five entries written gives lencon 4, which
        ' matches the 0 To lencon loop in ToMemory.
        lencon = lencon - 1
        ' Destroy the file spec because it is no longer needed
        FileSpec = Nothing
        FN = Nothing
        Shp = Nothing
        simple_shp = Nothing

        Exit Sub
errhandler:
        ' The original number, source and description reach the caller. lencon and the arrays keep
        ' whatever was written before the failure.
        Err.Raise(Err.Number, Err.Source, Err.Description)


    End Sub
End Module
