Option Strict Off
Option Explicit On
Friend Class frmOrtho
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The splash shows first. Then the files named in app.config are loaded and the plates are
    ''' reconstructed at the time in the time box.
    ''' </summary>
    Private Sub frmOrtho_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dialog.ShowDialog()
        RotationFile = System.Configuration.ConfigurationManager.AppSettings("RotationFile")
        FeatureFile = System.Configuration.ConfigurationManager.AppSettings("FeatureFile")
        bugfile = System.Configuration.ConfigurationManager.AppSettings("bugfile")
        PlateValues = System.Configuration.ConfigurationManager.AppSettings("PlateValues")
        Call LoadData()
        Call Reconstruct()
    End Sub

    ''' <summary>
    ''' Reads the rotation file, the plates (one a line: plate id, from age, to age, outline file)
    ''' with their outlines, and the sites (one a line: latitude, longitude, "label").
    ''' </summary>
    Sub LoadData()
        Call Open_Rotation_File()

        plates = 0
        If Dir(FeatureFile, vbNormal) = "" Then
            List1.Items.Add("Missing:" & FeatureFile)
        Else
            FileOpen(46, FeatureFile, OpenMode.Input)
            Do Until EOF(46)
                plates = plates + 1
                Input(46, PlateId(plates))
                Input(46, PlateFrom(plates))
                Input(46, PlateTo(plates))
                Input(46, PlateName(plates))
                PlateON(plates) = 1
            Loop
            FileClose(46)
        End If
        Call ToMemory()

        bugsw = 0
        If Dir(bugfile, vbNormal) = "" Then
            List1.Items.Add("Missing:" & bugfile)
        Else
            FileOpen(46, bugfile, OpenMode.Input)
            Do Until EOF(46)
                bugsw = bugsw + 1
                Input(46, bugslat(bugsw))
                Input(46, bugslong(bugsw))
                Input(46, bugstext(bugsw))
            Loop
            FileClose(46)
        End If
    End Sub

    ''' <summary>
    ''' Rotates each plate to PlateTime with galls()'s skip rules and rotation lookup, and draws
    ''' it on the globe in orthographic projection about (centY, centX). A negative (future) time
    ''' uses the 5 Ma rotations scaled by -|time|/5, as galls() does.
    ''' </summary>
    Sub Reconstruct()
        Dim cd As Integer
        Dim lines As Integer
        Dim loop3 As Integer
        Dim RotTime As Object
        Dim futureMult As Object
        Dim X As Object
        Dim Y As Object
        Dim Z As Object
        Dim R As Double
        Dim cr As Double
        Dim ct As Double
        Dim farge As Object

        PlateTime = Val(txtTime.Text)
        centY = Val(txtLat.Text)
        centX = Val(txtLong.Text)
        RotTime = PlateTime
        futureMult = 1
        If PlateTime < 0 Then
            RotTime = 5
            futureMult = -1 * (Math.Abs(PlateTime) / 5)
        End If
        Call rotfnd(RotTime, inc)

        ' Picture twips of the control: the globe is centred with a radius a little under half
        ' the smaller side.
        MDraw.Clear()
        cr = Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsX(MDraw.Width) / 2
        ct = Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsY(MDraw.Height) / 2
        R = 0.95 * Math.Min(cr, ct)
        MDraw.AddObject(4, cr - R, ct - R, cr + R, ct + R)
        farge = System.Drawing.ColorTranslator.ToOle(Color.Black)

        For cd = 1 To plates
            filename = PlateName(cd)
            If PlateON(cd) = 0 Then Continue For
            If RotTime > PlateFrom(cd) Then Continue For
            If PlateTo(cd) <> 0 And RotTime < PlateTo(cd) Then Continue For

            lencon = StoreLencon(cd)
            For lines = 0 To lencon
                latitude(lines) = StoreLat(cd, lines)
                longitude(lines) = StoreLong(cd, lines)
            Next lines
            For loop3 = 1 To inc
                If rot(loop3, 5) = PlateId(cd) Then
                    PLat = rot(loop3, 1)
                    PLon = rot(loop3, 2)
                    Omeg = rot(loop3, 3) * futureMult
                    Call Rotate(PLat, PLon, Omeg)
                End If
            Next loop3
            PlateObject = PlateId(cd)
            FeaturePos = cd

            ' A far-side point (x <= 0) or the 1000 part marker ends the polyline.
            For lines = 0 To lencon
                If longitude(lines) = 1000 Then
                    Call add_object_con(farge)
                    Continue For
                End If
                Call CARTESIAN(1, longitude(lines), latitude(lines), X, Y, Z)
                Call RotateZ(X, Y, Z, -centX)
                Call RotateY(X, Y, Z, centY)
                If X <= 0 Then
                    Call add_object_con(farge)
                Else
                    pts(md_count) = Int(cr + Y * R)
                    pts(md_count + 1) = Int(ct - Z * R)
                    md_count = md_count + 2
                End If
            Next lines
            Call add_object_con(farge)
        Next cd
    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        Call Reconstruct()
    End Sub

    Private Sub mnuMap_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMap.Click
        frmInteractive.Show()
    End Sub

    Private Sub mnuPlateIds_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPlateIds.Click
        ' A new list each time: a closed dialog keeps its items and its selection.
        Using PlateIds As New frmPlatesId
            PlateIds.ShowDialog()
        End Using
        List1.Items.Add("Plate Id: " & selected_plate)
    End Sub

    ''' <summary>
    ''' Lists each record of the chosen shapefile's table, all fields but the coordinate arrays.
    ''' </summary>
    Private Sub mnuShapeTable_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuShapeTable.Click
        Dim ShapefileName As String
        Dim Line As String
        Dim k As Integer
        ShapefileName = InputBox("Shapefile (.shp):", "Shapefile Table", "C:\maps\plate.shp")
        If ShapefileName = "" Then Exit Sub
        ' Closes the files that an earlier read left open, as ESRI.read_shape_files does.
        FileClose()
        On Error GoTo errhandler
        Call Read_ShapeFile(ShapefileName)
        If rsShapes Is Nothing Then Exit Sub
        rsShapes.MoveFirst()
        Do Until rsShapes.EOF
            Line = ""
            For k = 0 To rsShapes.Fields.Count - 1
                If rsShapes.Fields(k).Type <> ADODB.DataTypeEnum.adVariant Then Line = Line & rsShapes.Fields(k).Value & " "
            Next k
            List1.Items.Add(Trim(Line))
            rsShapes.MoveNext()
        Loop
        Exit Sub
errhandler:
        ' CShapeFile and CFileName report a missing or badly named file here.
        List1.Items.Add(Err.Description)
    End Sub

    Private Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
End Class
