''' <summary>
''' Each test makes its input files in a new temporary folder that is also the working folder, so
''' the Windows path C:\name\file that the program insists on is the file C:/name/file below it
''' (MONO_IOMAP=all maps the backslashes).
''' </summary>
Module TestFiles
    Function NewFolder(ByVal name As String) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "rotateortho-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "C:", name))
        Directory.SetCurrentDirectory(root)
        Return "C:\" & name & "\"
    End Function

    Sub WriteFile(ByVal windowsPath As String, ByVal ParamArray lines() As String)
        File.WriteAllText(windowsPath.Replace("\", "/"), String.Join(vbCrLf, lines) & vbCrLf)
    End Sub

    ''' <summary>
    ''' A dBase III table: fields 10 wide, kinds one letter each (C or N), rows of text values.
    ''' </summary>
    Sub WriteDbf(ByVal windowsPath As String, ByVal names() As String, ByVal kinds As String, ByVal ParamArray rows()() As String)
        Using out As New BinaryWriter(File.Create(windowsPath.Replace("\", "/")))
            out.Write(New Byte() {3, 126, 1, 1})
            out.Write(rows.Length)
            out.Write(CShort(33 + 32 * names.Length))
            out.Write(CShort(1 + 10 * names.Length))
            out.Write(New Byte(19) {})
            For f As Integer = 0 To names.Length - 1
                out.Write(Text.Encoding.ASCII.GetBytes(names(f).PadRight(11, ChrW(0))))
                out.Write(CByte(AscW(kinds(f))))
                out.Write(New Byte(3) {})
                out.Write(New Byte() {10, 0})
                out.Write(New Byte(13) {})
            Next
            out.Write(CByte(&HD))
            For Each row As String() In rows
                out.Write(CByte(AscW(" "c)))
                For Each value As String In row
                    out.Write(Text.Encoding.ASCII.GetBytes(value.PadRight(10)))
                Next
            Next
            out.Write(CByte(&H1A))
        End Using
    End Sub

    Function MakePart(ByVal ParamArray xy() As Double) As CPart
        MakePart = New CPart
        For k As Integer = 0 To xy.Length - 2 Step 2
            Dim aPoint As New CPoint
            aPoint.X = xy(k)
            aPoint.Y = xy(k + 1)
            MakePart.Add(aPoint)
        Next
    End Function

    Function Coordinates(ByVal aPart As CPart) As Double()
        Dim values As New Collections.Generic.List(Of Double)
        For Each aPoint As CPoint In aPart
            values.Add(aPoint.X)
            values.Add(aPoint.Y)
        Next
        Return values.ToArray()
    End Function

    ''' <summary>
    ''' The box of object index (numbered from 1) on a drawing: x1, y1, x2, y2.
    ''' </summary>
    Function Bounds(ByVal draw As AxMetaDrawLib.AxMetaDraw, ByVal index As Integer) As Double()
        Dim box(3) As Double
        draw.Current = index
        draw.GetBounds(box(0), box(1), box(2), box(3), 0)
        Return box
    End Function

    ''' <summary>
    ''' The boxes of the objects whose Name tag is name, in the order drawn.
    ''' </summary>
    Function NamedBoxes(ByVal draw As AxMetaDrawLib.AxMetaDraw, ByVal name As String) As Collections.Generic.List(Of Double())
        Dim count As Integer = draw.Current
        NamedBoxes = New Collections.Generic.List(Of Double())
        For index As Integer = 1 To count
            draw.Current = index
            If CStr(draw.ObjTags("Name")) = name Then NamedBoxes.Add(Bounds(draw, index))
        Next
        draw.Current = count
    End Function

    ''' <summary>
    ''' Closes a shapefile object's files through its own terminate routine, which nothing in
    ''' the program calls.
    ''' </summary>
    Sub Closed(ByVal shapefile As CShapeFile)
        GetType(CShapeFile).GetMethod("Class_Terminate_Renamed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(shapefile, Nothing)
    End Sub

    ''' <summary>
    ''' Runs action, closing each message box that it shows, and gives the boxes' captions.
    ''' </summary>
    Function Answered(ByVal action As Action) As Collections.Generic.List(Of String)
        Dim captions As New Collections.Generic.List(Of String)
        Using ticker As New Timer With {.Interval = 50}
            AddHandler ticker.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                            captions.Add(box.Text)
                                            box.Close()
                                        Next
                                    End Sub
            ticker.Start()
            action()
        End Using
        Return captions
    End Function

    Sub AssertNear(ByVal expected As Double, ByVal actual As Double, ByVal tolerance As Double)
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub
End Module
