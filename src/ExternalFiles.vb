''' <summary>
''' Loads plate outlines into the shared longitude and latitude arrays, with lencon holding the
''' index of the last stored point. Readfile picks a reader by file extension: .shp goes to
''' ESRI.read_shape_files, .gen holds plain longitude/latitude pairs, and .pla holds pen-coded rows.
''' A 1000,1000 pair marks a break between segments. ToMemory calls Readfile once per plate and
''' copies the arrays into per-plate storage, so Readfile must leave lencon correct.
''' Open_Rotation_File fills par and rottext, and parlen ends as the count of rows.
''' </summary>
Module ExternalFiles
    Sub Readfile()


        ' An empty, missing or unknown file reads nothing, and lencon -1 stores no points for it.
        lencon = -1
        ' With an empty name no branch runs, including the separate .pla test, so lencon stays -1.
        If filename = "" Then

        ElseIf LCase(Right(filename, 4)) = ".shp" Then
            Dim lef As String
            Dim fl As String
            fl = filename
            ' Dir returns an empty string when the file is absent, so the name is reported as
            ' missing instead of opened.
            lef = Dir(fl, vbNormal)

            ' Read the Shapefile
            If lef <> "" Then
                ESRI.read_shape_files()
            Else
                frmOrtho.List1.Items.Add("Missing:" & filename)

            End If

        ElseIf LCase(Right(filename, 4)) = ".gen" Then
            Dim lef As String
            Dim fl As String


            fl = filename
            lef = Dir(fl, vbNormal)

            'Read general matlab file
            If lef <> "" Then
                Dim i As Short

                ' FileClose with no arguments closes every open file before number 99 is reused.
                FileClose()
                FileOpen(99, fl, OpenMode.Input)

                i = 0
                ' Each pass reads one longitude and one latitude, so 3 pairs leave i = 3 and
                ' lencon = 2.
                Do Until EOF(99)
                    Input(99, longitude(i))
                    Input(99, latitude(i))
                    i = i + 1
                Loop
                lencon = i - 1
                FileClose(99)
            Else
                frmOrtho.List1.Items.Add("Missing:" & filename)
            End If

        End If

        ' This test stands apart from the chain above, but the extensions differ, so at most one
        ' reader runs.
        If LCase(Right(filename, 4)) = ".pla" Then

            Dim lef As String
            Dim fl As String

            fl = filename
            lef = Dir(fl, vbNormal)



            If lef <> "" Then


                Dim lat As Single
                Dim header As String
                Dim long_ As Single
                Dim pen As Single
                Dim i As Short

                FileOpen(1, filename, OpenMode.Input)
                ' The first two fields are read as a header and discarded.
                Input(1, header)
                Input(1, header)
                i = 0
                Do While Not EOF(1)

                    Input(1, long_)
                    Input(1, lat)
                    Input(1, pen)
                    ' Pen 3 starts a new segment, so a break marker is stored before the point and
                    ' i advances twice. Rows (10,20,2),(11,21,3) give 10/20, 1000/1000, 11/21 and
                    ' lencon 2.
                    If pen = 3 Then
                        longitude(i) = 1000
                        latitude(i) = 1000
                        i = i + 1
                        longitude(i) = long_
                        latitude(i) = lat
                    Else
                        longitude(i) = long_
                        latitude(i) = lat
                    End If
                    i = i + 1
                Loop
                lencon = i - 1
                FileClose(1)
            Else
                frmOrtho.List1.Items.Add("Missing:" & filename)

            End If
        End If
    End Sub
    Sub ToMemory()

        Dim i As Integer
        Dim j As Integer
        For i = 1 To plates

            filename = PlateName(i)
            Readfile()
            ' When Readfile leaves lencon at -1, nothing is copied and StoreLencon(i) records -1.
            For j = 0 To lencon

                StoreLat(i, j) = latitude(j)
                StoreLong(i, j) = longitude(j)
            Next j
            StoreLencon(i) = lencon
        Next i
        StoreMem = True

    End Sub
    Sub Open_Rotation_File()
        On Error GoTo errhandler


        Dim s As String
        Dim strTest(10) As String
        Dim pos As Integer
        Dim i As Integer
        FileOpen(45, RotationFile, OpenMode.Input)
        parlen = 1
        Do While Not EOF(45)
            s = LineInput(45)
            ' Each token is cut at the first space. For a line of exactly six values, the sixth
            ' pass finds no space, so strTest(6) is empty and the value falls to strTest(7).
            For i = 1 To 6
                pos = InStr(s, " ")
                strTest(i) = Trim(Left(s, pos))
                s = Trim(s)
                s = Trim(Right(s, Len(s) - pos))
            Next i
            strTest(7) = s
            ' This moves that sixth value back and stores "!" as the text.
            If strTest(6) = "" Then
                strTest(6) = strTest(7)
                strTest(7) = "!"
            End If
            For i = 1 To 6
                par(i, parlen) = strTest(i)
            Next i
            ' String fields are converted on assignment, then shifted. A row starting "10 60"
            ' gives par(1)=5 and par(2)=10.
            par(1, parlen) = par(1, parlen) - 5
            par(2, parlen) = par(2, parlen) - 50
            par(6, parlen) = par(6, parlen) - 5
            par(3, parlen) = par(3, parlen) + 20
            par(4, parlen) = par(4, parlen) * -1
            par(5, parlen) = par(5, parlen) / 3
            rottext(parlen) = strTest(7)
            parlen = parlen + 1
        Loop
        ' The loop leaves parlen one past the last row.
        parlen = parlen - 1
        FileClose(45)
        Exit Sub
errhandler:
        FileClose(45)
        ' s shows the unparsed remainder, and parlen then ends at the last good row.
        frmOrtho.List1.Items.Add("Rotation File Corrupt")
        frmOrtho.List1.Items.Add("At:" & parlen & "  " & s)
        parlen = parlen - 1
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Sets file to the text after the last backslash, less its last four characters. For
    ''' "C:\data\plate.pla" the last backslash is at position 8, so Mid(sFile, 9, 5) gives "plate".
    ''' With no backslash, file is left unchanged.
    ''' </summary>
    Sub strip_filename(ByRef sFile As String, ByRef file As String)

        Dim i As Object
        Dim d As Object

        For i = 1 To Len(sFile)

            If Mid(sFile, i, 1) = "\" Then

                d = i
                file = Mid(sFile, i + 1, Len(sFile) - 4 - i)
            End If
        Next i
    End Sub
End Module
