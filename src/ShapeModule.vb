' Loads a shapefile into the shared in-memory recordset rsShapes, one row per point, multipoint or
' part, for other code to read through the module's public variables. Read_ShapeFile first tries
' to open a temporary copy of the matching DBF through ADO, and drops the attributes on any
' failure or on a record count mismatch. It then builds rsShapes with the DBF columns first, in
' DBF order, followed by the geometry columns. Finally it walks the shapes and writes each part's
' coordinates as arrays. Errors in the shape phase close everything and leave rsShapes as Nothing.
Option Explicit On 

Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module ShapeModule
    ''' <summary>
    ''' Filled by Read_ShapeFile and replaced on each call. Holds one row per non-null point or
    ''' multipoint, and one row per part of each polygon or polyline.
    ''' </summary>
    Public rsShapes As ADODB.Recordset
    Public ShapeCount As Integer
    Public NullShapeCount As Integer
    Public ShapePartCount As Integer
    ''' <summary>
    ''' Module-level loop counters, so after a load they keep the last values that Read_ShapeFile
    ''' gave them. The error message title reports i as the shape number.
    ''' </summary>
    Public j As Integer
    Public i As Integer
    Public k As Integer
    Public l As Integer
    Public SFileType As Integer

    Public Sub Read_ShapeFile(ByRef ShapefileName As String)

        ' Closing and dropping the previous recordset first means a failed load leaves no stale
        ' data from an earlier file.
        If Not rsShapes Is Nothing Then
            If rsShapes.State = ADODB.ObjectStateEnum.adStateOpen Then
                rsShapes.Close()
            End If
        End If
        rsShapes = Nothing

        ' The counters are reset so that readers never mix counts from two files.
        ShapeCount = 0
        NullShapeCount = 0
        ShapePartCount = 0

        Dim cn As New ADODB.Connection
        Dim bCopy As Boolean
        Dim rsDBF As New ADODB.Recordset
        Dim FNAME As New CFileName
        Dim aLatArray() As Single
        Dim aLongArray() As Single

        Dim aShape As _IShape
        Dim aShapeFile As New CShapeFile

        Dim aMultiPoint As CMultiPoint
        Dim aPart As CPart
        Dim DBFPath As String
        Dim aPoint As CPoint
        Dim aPolygon As CPolygon
        Dim aPolyline As CPolyLine
        Dim PartNumber As Integer
        Dim PointCount As Integer
        Dim TestFieldName As String

        'get path of .shp file
        FNAME.SetFileSpec = ShapefileName

        aShapeFile.SetFileSpec(FNAME, CShapeFile.OPENCREATE.OPENIT)

        ' Find out the shape type of the file
        SFileType = aShapeFile.FileType

        ' get # of shapes (i.e. # of map records in .shp file)
        ShapeCount = aShapeFile.Count


        ' open DBF
        On Error GoTo SkipDBF
        ' The path is cut just before the last occurrence of the base name, leaving the folder
        ' with its trailing separator. For example, "C:\maps\roads.shp" with base "roads" gives
        ' "C:\maps\".
        DBFPath = Left(FNAME.GetFileSpec, InStrRev(FNAME.GetFileSpec, FNAME.GetBaseName) - 1)
        ' A leftover copy from an earlier run is removed so that the copy made next reflects the
        ' current DBF.
        If Dir(DBFPath & "Jx23fxeZ.DBF") <> "" Then
            Kill((DBFPath & "Jx23fxeZ.DBF"))
        End If
        FileCopy(DBFPath & FNAME.GetBaseName & ".DBF", (DBFPath & "Jx23fxeZ.DBF"))

        With cn
            ' A client-side cursor lets RecordCount below report the real row count, which the
            ' mismatch check depends on.
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The Data Source is the folder, and the table is named by file, so the query reads
            ' the temporary copy rather than the original DBF.
            .Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & DBFPath & ";Extended Properties=dBase IV;")
        End With

        With rsDBF
            .Open("Select * from Jx23fxeZ", cn, _
                ADODB.CursorTypeEnum.adOpenStatic, _
                ADODB.LockTypeEnum.adLockReadOnly)
        End With

        ' A count mismatch means rows can't be paired with shapes by position, so the DBF is
        ' dropped and only geometry is loaded.
        If rsDBF.RecordCount <> ShapeCount Then
            MsgBox("Number of records in DBF file (" & VB6.Format(rsDBF.RecordCount) & _
                ") does not match shapefile (" & VB6.Format(ShapeCount) & "). Will continue anyway!")
            rsDBF.Close()
            rsDBF = Nothing
        End If

SkipDBF:
        ' SkipDBF is reached on both the normal path and the error path, so Err.Number tells them
        ' apart. On failure rsDBF ends as Nothing, which every later step checks.
        If Err.Number <> 0 Then
            MsgBox(Err.Source & "-->" & Err.Description, , _
                "DBF Error - Will continue without data from a DBF file")
            If Not rsDBF Is Nothing Then
                If rsDBF.State = ADODB.ObjectStateEnum.adStateOpen Then
                    rsDBF.Close()
                End If
            End If
            rsDBF = Nothing
        End If


        ' NOW APPEND COLUMNS FROM DBF AND ALSO APPEND THE SHPL, SHPP and POINTS FIELDS
        ' to rsShapes
        ' GoTo -1 ends the handling of a DBF failure, so that later errors reach ErrHandler.
        On Error GoTo -1
        On Error GoTo ErrHandler


        'retrieve a certain shapeFile

        rsShapes = New ADODB.Recordset

        With rsShapes

            ' FIRST COPY THE INFO (FIELDS) FROM THE DBF
            If Not rsDBF Is Nothing Then
                ' Each DBF column is copied in order. Any DBF column whose name collides with a
                ' geometry column appended below is renamed first.
                For i = 0 To rsDBF.Fields.Count - 1
                    TestFieldName = UCase(rsDBF.Fields(i).Name)
                    bCopy = (TestFieldName = "SHP") Or _
                    (TestFieldName = "PART") Or _
                    (TestFieldName = "POINTS") Or _
                    (TestFieldName = "LATARRAY") Or _
                    (TestFieldName = "LONGARRAY") Or _
                    (TestFieldName = "LATARRAY2") Or _
                    (TestFieldName = "LONGARRAY2")


                    ' A new name is the first six characters plus "_" and a counter. For example,
                    ' "POINTS" becomes "POINTS_1", or "POINTS_2" if another DBF column is already
                    ' called POINTS_1.
                    j = 1
                    While bCopy
                        TestFieldName = UCase(Left(rsDBF.Fields(i).Name, 6) & "_" & VB6.Format(j))
                        j = j + 1
                        bCopy = False
                        ' The loop stops once j reaches 100, after 99 names have been tried.
                        ' Jumping to ErrHandler abandons the whole load.
                        If j = 100 Then
                            MsgBox("Tried 99 times to find a better name for " & rsDBF.Fields(i).Name)
                            GoTo ErrHandler
                        End If
                        For k = 0 To rsDBF.Fields.Count - 1
                            If k <> i Then
                                bCopy = TestFieldName = UCase(rsDBF.Fields(k).Name)
                                If bCopy Then Exit For
                            End If
                        Next
                    End While

                    ' Same type, size and position as in the DBF, so rsShapes field j matches
                    ' rsDBF field j in the copy loops below.
                    .Fields.Append(TestFieldName, rsDBF.Fields(i).Type, _
                        rsDBF.Fields(i).DefinedSize)
                Next
            End If

            ' The geometry columns come after all DBF columns, so their positions start at the DBF
            ' column count.
            .Fields.Append("SHP", ADODB.DataTypeEnum.adInteger) ' shape number
            .Fields.Append("PART", ADODB.DataTypeEnum.adInteger) ' shape part number
            .Fields.Append("POINTS", ADODB.DataTypeEnum.adInteger) ' Number of points in part
            .Fields.Append("LatArray", ADODB.DataTypeEnum.adVariant) 'array of lat points
            .Fields.Append("LongArray", ADODB.DataTypeEnum.adVariant) 'array of long points
            .Fields.Append("LatArray2", ADODB.DataTypeEnum.adVariant) 'array of lat points
            .Fields.Append("LongArray2", ADODB.DataTypeEnum.adVariant) 'array of long points

            ' Opening with no source or connection creates a standalone recordset from the
            ' appended fields. Optimistic locking allows the AddNew and Update calls below.
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            .LockType = ADODB.LockTypeEnum.adLockOptimistic
            .Open()
        End With

        Dim aNumFields As Integer


        ' NOW GO THRU ALL THE SHAPES AND FILL IN THE renamed shape recordset
        NullShapeCount = 0 'they will be skipped
        ' With -1 the attribute copy loops run zero times when there is no DBF.
        aNumFields = -1

        ' First the DBF data

        If Not rsDBF Is Nothing Then

            If rsDBF.State = ADODB.ObjectStateEnum.adStateOpen Then
                ' DBF rows are read in step with shape numbers. Row n belongs to shape n, so each
                ' branch advances exactly once per shape, null or not.
                rsDBF.MoveFirst()
                aNumFields = rsDBF.Fields.Count - 1

            End If
        End If

        ' THEN THE SHAPE RELATED DATA
        Select Case aShapeFile.FileType

            Case CShapeFile.SHAPEFILETYPE.typePoint

                With rsShapes

                    ' A point row uses the same two-slot arrays every time, and only index 0 is
                    ' written. Readers should rely on POINTS rather than the array length.
                    ReDim aLatArray(0 To 1)
                    ReDim aLongArray(0 To 1)
                    For i = 1 To ShapeCount
                        aPoint = aShapeFile.Item(i)
                        aShape = aPoint
                        ' Null shapes get no row but still count, and SHP keeps the file's record
                        ' number i. Row numbers therefore skip the null shapes.
                        If aShape.IsNull Then
                            NullShapeCount = NullShapeCount + 1
                            If Not rsDBF Is Nothing Then rsDBF.MoveNext()
                        Else

                            .AddNew()

                            'Fill in shape number ,  shape part number and point number
                            .Fields("SHP").Value = i
                            .Fields("part").Value = 1
                            For j = 0 To aNumFields
                                ' A DBF value the target field rejects is skipped, and the rest of
                                ' the columns are still copied.
                                On Error Resume Next

                                .Fields(j).Value = rsDBF.Fields(j).Value


                            Next
                            ' Error handling is restored so that geometry failures go to
                            ' ErrHandler and abort the load.
                            On Error GoTo ErrHandler
                            ' coord info
                            aLatArray(0) = aPoint.Y
                            ' LatArray always holds Y and LongArray holds X.
                            aLongArray(0) = aPoint.X


                            .Fields("POINTS").Value = 1
                            .Fields("LatArray").Value = aLatArray
                            .Fields("LongArray").Value = aLongArray

                            ' The second pair of arrays starts with the same values as the first.
                            .Fields("LatArray2").Value = aLatArray
                            .Fields("LongArray2").Value = aLongArray

                            .Update()


                            ' The DBF is advanced only after the row is saved, so the next shape
                            ' reads the next record.
                            If Not rsDBF Is Nothing Then rsDBF.MoveNext()
                        End If
                    Next

                End With

            Case CShapeFile.SHAPEFILETYPE.typeMultiPoint

                With rsShapes


                    For i = 1 To ShapeCount
                        aMultiPoint = aShapeFile.Item(i)
                        aShape = aMultiPoint
                        If aShape.IsNull Then
                            NullShapeCount = NullShapeCount + 1
                            If Not rsDBF Is Nothing Then rsDBF.MoveNext()
                        Else

                            .AddNew()

                            'Fill in shape number ,  shape part number and point number
                            .Fields("SHP").Value = i
                            .Fields("part").Value = 1
                            For j = 0 To aNumFields
                                On Error Resume Next

                                .Fields(j).Value = rsDBF.Fields(j).Value


                            Next
                            On Error GoTo ErrHandler
                            ' count number of points
                            ReDim aLatArray(0 To aMultiPoint.Count - 1)
                            ReDim aLongArray(0 To aMultiPoint.Count - 1)

                            PointCount = 0

                            For Each aPoint In aMultiPoint

                                aLatArray(PointCount) = aPoint.Y
                                aLongArray(PointCount) = aPoint.X

                                PointCount = PointCount + 1
                            Next

                            .Fields("POINTS").Value = PointCount
                            ' Trimming to PointCount keeps the arrays exactly as long as the
                            ' points that were actually enumerated.
                            ReDim Preserve aLatArray(0 To PointCount - 1)
                            ReDim Preserve aLongArray(0 To PointCount - 1)

                            .Fields("LatArray").Value = aLatArray
                            .Fields("LongArray").Value = aLongArray

                            .Fields("LatArray2").Value = aLatArray
                            .Fields("LongArray2").Value = aLongArray

                            .Update()


                            If Not rsDBF Is Nothing Then rsDBF.MoveNext()
                        End If
                    Next

                End With

            Case CShapeFile.SHAPEFILETYPE.typePolygon

                With rsShapes

                    For i = 1 To ShapeCount
                        aPolygon = aShapeFile.Item(i)
                        aShape = aPolygon
                        If aShape.IsNull Then
                            NullShapeCount = NullShapeCount + 1
                            If Not rsDBF Is Nothing Then rsDBF.MoveNext()
                        Else
                            PartNumber = 0
                            ' Each part becomes its own row. All rows of one polygon share SHP = i
                            ' and the same DBF attributes, with PART numbered from 1.
                            For Each aPart In aPolygon
                                PartNumber = PartNumber + 1

                                .AddNew()

                                'Fill in shape number ,  shape part number and point number
                                .Fields("SHP").Value = i
                                .Fields("part").Value = PartNumber
                                For j = 0 To aNumFields
                                    On Error Resume Next

                                    .Fields(j).Value = rsDBF.Fields(j).Value


                                Next
                                On Error GoTo ErrHandler
                                ' count number of points
                                ReDim aLatArray(0 To aPart.Count - 1)
                                ReDim aLongArray(0 To aPart.Count - 1)

                                PointCount = 0

                                For Each aPoint In aPart

                                    aLatArray(PointCount) = aPoint.Y
                                    aLongArray(PointCount) = aPoint.X

                                    PointCount = PointCount + 1
                                Next

                                .Fields("POINTS").Value = PointCount
                                ReDim Preserve aLatArray(0 To PointCount - 1)
                                ReDim Preserve aLongArray(0 To PointCount - 1)

                                .Fields("LatArray").Value = aLatArray
                                .Fields("LongArray").Value = aLongArray

                                .Fields("LatArray2").Value = aLatArray
                                .Fields("LongArray2").Value = aLongArray

                                .Update()


                            Next

                            ' The DBF moves once per polygon, after all its parts, because the
                            ' attributes belong to the whole shape.
                            If Not rsDBF Is Nothing Then rsDBF.MoveNext()

                        End If
                    Next

                End With

            Case CShapeFile.SHAPEFILETYPE.typePolyLine

                With rsShapes

                    For i = 1 To ShapeCount
                        aPolyline = aShapeFile.Item(i)
                        aShape = aPolyline
                        If aShape.IsNull Then
                            NullShapeCount = NullShapeCount + 1
                            If Not rsDBF Is Nothing Then rsDBF.MoveNext()
                        Else
                            PartNumber = 0
                            For Each aPart In aPolyline
                                PartNumber = PartNumber + 1

                                .AddNew()

                                'Fill in shape number ,  shape part number and point number
                                .Fields("SHP").Value = i
                                .Fields("part").Value = PartNumber
                                ' Here the resume-next scope covers the whole copy loop, with the
                                ' same effect: failing columns are skipped.
                                On Error Resume Next
                                For j = 0 To aNumFields

                                    .Fields(j).Value = rsDBF.Fields(j).Value

                                Next
                                On Error GoTo ErrHandler

                                ' count number of points

                                ReDim aLatArray(0 To aPart.Count - 1)
                                ReDim aLongArray(0 To aPart.Count - 1)

                                PointCount = 0

                                For Each aPoint In aPart

                                    aLatArray(PointCount) = aPoint.Y
                                    aLongArray(PointCount) = aPoint.X

                                    PointCount = PointCount + 1
                                Next

                                .Fields("POINTS").Value = PointCount
                                ReDim Preserve aLatArray(0 To PointCount - 1)
                                ReDim Preserve aLongArray(0 To PointCount - 1)

                                .Fields("LatArray").Value = aLatArray
                                .Fields("LongArray").Value = aLongArray
                                .Fields("LatArray2").Value = aLatArray
                                .Fields("LongArray2").Value = aLongArray

                                .Update()


                            Next
                            ' For polylines the DBF is advanced only while it is still open.
                            If Not rsDBF Is Nothing Then
                                If rsDBF.State = ADODB.ObjectStateEnum.adStateOpen Then
                                    rsDBF.MoveNext()
                                End If
                            End If
                        End If
                    Next
                End With

            ' Any other shape type raises an error, which goes to ErrHandler, so no recordset is
            ' kept.
            Case Else
                ' OOPS WHAT IS THIS
                Err.Raise(9999, "button click", "Unsupported shape type")
        End Select

        ' Because of the rows-per-part layout, this is the total of non-null point and multipoint
        ' shapes plus all polygon and polyline parts.
        ShapePartCount = rsShapes.RecordCount

        ' On success the DBF, the connection and the temporary copy are released, and only
        ' rsShapes stays open.
        If Not rsDBF Is Nothing Then
            If rsDBF.State = ADODB.ObjectStateEnum.adStateOpen Then
                rsDBF.Close()
            End If
        End If
        rsDBF = Nothing


        If Not cn Is Nothing Then
            If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
        End If
        cn = Nothing

        ' The temporary DBF copy is deleted so it doesn't linger in the shapefile's folder.
        If Dir(DBFPath & "Jx23fxeZ.DBF") <> "" Then
            Kill((DBFPath & "Jx23fxeZ.DBF"))
        End If

        FNAME = Nothing
        aShapeFile = Nothing

        ' Exit Sub keeps the success path from falling into ErrHandler, which would discard
        ' rsShapes.
        Exit Sub

' Everything opened during the load is closed, the temporary DBF copy is removed, and rsShapes is set
' to Nothing, so no partly filled recordset is kept.
ErrHandler:
        If Not rsShapes Is Nothing Then
            If rsShapes.State = ADODB.ObjectStateEnum.adStateOpen Then
                rsShapes.Close()
            End If
        End If
        rsShapes = Nothing

        If Not rsDBF Is Nothing Then
            If rsDBF.State = ADODB.ObjectStateEnum.adStateOpen Then
                rsDBF.Close()
            End If
        End If
        rsDBF = Nothing

        If Not cn Is Nothing Then
            If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
        End If
        cn = Nothing

        If Dir(DBFPath & "Jx23fxeZ.DBF") <> "" Then
            Kill((DBFPath & "Jx23fxeZ.DBF"))
        End If

        ' The message is only shown when an error is recorded. Its title carries the shape number
        ' i being processed when the load stopped.
        If Err.Number <> 0 Then

            MsgBox(Err.Source & "-->" & Err.Description, , _
            "SHAPE Error (Shape " & VB6.Format(i) & ")")
        End If



    End Sub

End Module
